' Partial Expediente members that build the authenticated-copy dataset for an expediente, hand out
' order numbers and ids for the orders book, delete orders-book and incident-book entries, return
' encargante and colegiado history, and delete an expediente with all its dependent rows and
' working files. Every method either works against the DBCentral database or delegates to an
' overload that does. Every method reports errors the same way: an already logged
' LogSavedException is rethrown unchanged, and any other exception is written to the server log
' and replaced by a new LogSavedException. The two BorrarExpediente overloads form a chain: the
' id-only one rejects expedientes with related children, collects file paths, calls the
' transactional one, and deletes physical files only after the commit.
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic
Imports Generic.Databases
Imports System.Web
Imports System.Data
Imports Generic.Converters
Imports Generic.Resources
Imports Generic.Reports
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Configuration
Imports System.Xml
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Comunicaciones

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Obtiene los datos de un expediente de forma bonita y en XML para una copia autenticada"
    'Se envía un dataset vacio que se rellena con las distintas tablas que representan al expediente:
    'Expediente,Documentos,Carpetas,Encargantes,Relacionados,Agentes Salud,Coordinadores,Libro Ordenes,Isncripciones...(todo lo que viene de los informes de las fichas)    
    'iIdEntidad, nos llega en este caso a traves de GetDatosEntidadParaCopiaAutenticada()
    Public Sub ObtenDataSetXMLCopiaAutenticada(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Generic.ServiceComponents.Number, ByRef dSetResult As DataSet, ByVal iObjetoUnico As Integer, ByVal iIdcopia As Integer, ByVal iIdDocumento As Byte)

        ' Several command variables are reused for different queries in turn;
        ' dbCmdSelectXmlColegiado in particular carries the colegiado, delegation NIF and
        ' delegation configuration queries one after another.
        Dim dbCmdSelectXmlExpediente, dbCmdSelectXmlDocumentos, dbCmdSelectXmlColegiado, dbCmdSelectXMLDocumentacionDeObjetosUnicosDeExpediente, dbCmdSelectXMLDireccionesColegiado, dbCmdSelectXMLSituacionExpediente, dbCmdSelectXMLEncargados, dbCmdSelectXMLFacultativosColaboradores, dbCmdSelectXMLCoordinadores, dbCmdPrincipales, dbCmdSecundarios, dbCmdSelectXMLOpcionesMenu, dbCmdSelectXMLDireccionesEntidad As IDbCommand

        ' Opened only when the caller passes no transaction. The flag below records its commit, so
        ' the Catch blocks never roll back work that has already been committed.
        Dim dbTransLocal As IDbTransaction
        Dim bTransLocalConfirmada As Boolean
        Dim dbConn As IDbConnection
        Dim dtDelegacionExpediente As DataTable
        Dim iIdEntidadDelegacion As Integer

        Dim dtAdicional As DataTable
        Dim drAdicional As DataRow
        ' A Boolean local, so it starts False. While it stays False, the colegiado, delegation,
        ' encargante and InfoAdicional tables are loaded. Otherwise the whole dataset is emptied
        ' before returning.
        Dim copia_autenticada As Boolean

        Dim iIdExpediente As Integer

        Dim ArqData As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim objNavision As New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
        Dim objEntidad As New Entidad
        Dim docObject As New Documento

        Dim iIdColegiado As Integer

        ' Loaded tables accumulate in the caller's dSetResult by name, so table names added here
        ' must not clash with tables the caller already put in it.
        Try

            ' Voy a comprobar si la copia ha sido verificada ya previamente, lo cual no es un requisito. 
            ' Solo guarda la copia y se genera. 
            ' En tal caso, no enviare el expediente sino solo los documentos de la copia. 


            iIdColegiado = ArqData.GetIdColegiadoFromIdEntidad(iIdEntidad.Value)

            ' Both branches run the same sequence of queries. The first uses the caller's
            ' transaction and leaves commit to the caller. The second opens, commits and closes
            ' its own transaction. Any change to the query sequence has to be made in both
            ' branches.
            If dbTrans IsNot Nothing Then

                dbCmdSelectXmlExpediente = Consultas.dbCmdSelectXMLExpediente(iObjetoUnico)
                dbCmdSelectXmlExpediente.Transaction = dbTrans
                Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlExpediente, dSetResult, TABLA_EXPEDIENTE)

                ' With no expediente row, iIdExpediente and iIdEntidadDelegacion stay 0, and every
                ' later query in this branch runs with those zeros.
                If dSetResult.Tables(TABLA_EXPEDIENTE).Rows.Count > 0 Then
                    iIdExpediente = dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("id_expediente")
                    ' Only the first two characters of expediente_codigo_archivo are passed to the
                    ' delegation-code lookup. A code shorter than two characters makes Substring
                    ' throw, and the error ends up in the general Catch.
                    iIdEntidadDelegacion = Database("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("expediente_codigo_archivo").Substring(0, 2)))
                Else
                    'error
                End If

                ' The second argument is 3 when a single document is requested and 2 otherwise.
                ' Both results land in the "CopiaAutenticada" table.
                If iIdDocumento > 0 Then
                    'si sólo se quiere un documento en la copia
                    dbCmdSelectXmlDocumentos = Consultas.dbCmdSelectDocumentacionCopiaAutenticada(iIdcopia, 3)
                Else
                    dbCmdSelectXmlDocumentos = Consultas.dbCmdSelectDocumentacionCopiaAutenticada(iIdcopia, 2)
                End If
                Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlDocumentos, dSetResult, "CopiaAutenticada")

                ' Only an empty result assigns the flag; a non-empty result leaves it as it was.
                If dSetResult.Tables("CopiaAutenticada").Rows.Count > 0 Then
                Else
                    copia_autenticada = False
                End If


                ' The encargante id found here is the filter for the encargantes query built
                ' below.
                Dim iIdEncargante As Integer = ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, True, False, False, 0)

                'Si sólo se quiere un documento en la copia
                If iIdDocumento > 0 Then
                    ' When iIdDocumento is above 0 this loads that one document. A Fecha_Registro
                    ' text column is then added and filled from the entry date of row 0. If no row
                    ' comes back, Rows(0) throws and the error goes to the Catch.
                    dbCmdSelectXmlDocumentos = Consultas.dbCmdSelectDocumentos(iIdExpediente, iIdDocumento)
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlDocumentos, dSetResult, TABLA_DOCUMENTOS)
                    dSetResult.Tables(TABLA_DOCUMENTOS).Columns.Add("Fecha_Registro")
                    dSetResult.Tables(TABLA_DOCUMENTOS).Rows(0).Item("Fecha_Registro") = dSetResult.Tables(TABLA_DOCUMENTOS).Rows(0).Item(FECHA_ENTRADA).ToShortDateString
                End If

                If copia_autenticada = False Then

                    dbCmdSelectXmlColegiado = Consultas.dbCmdSelectXmlColegiado(iIdColegiado)
                    dbCmdSelectXMLSituacionExpediente = Consultas.dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente(iObjetoUnico)
                    dbCmdSelectXMLDireccionesEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdEntidad.Value, 2, -1, False)
                    ' Uses the encargante id obtained above for this expediente.
                    dbCmdSelectXMLEncargados = Consultas.dbCmdSelectXMLEncargantesEnExpedienteDeDocumentos(iIdExpediente, iIdEncargante, 200)

                    dbCmdSelectXmlColegiado.Transaction = dbTrans
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlColegiado, dSetResult, "Colegiado")

                    dbCmdSelectXMLDireccionesEntidad.Transaction = dbTrans
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXMLDireccionesEntidad, dSetResult, "DireccionColegiado")

                    dbCmdSelectXMLEncargados.Transaction = dbTrans
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXMLEncargados, dSetResult, TABLA_ENCARGANTES)

                    dbCmdSelectXMLSituacionExpediente.Transaction = dbTrans
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXMLSituacionExpediente, dSetResult, "Situacion")

                    ' Now that the expediente row has given the delegation entity, its NIF,
                    ' addresses and configuration are loaded as "Delegacion",
                    ' "DireccionDelegacion" and "ConfiguracionDelegacion".
                    dbCmdSelectXmlColegiado = Consultas.dbCmdSelectXMLNifEntidad(iIdEntidadDelegacion)
                    dbCmdSelectXmlColegiado.Transaction = dbTrans
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlColegiado, dSetResult, "Delegacion")

                    dbCmdSelectXMLDireccionesEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdEntidadDelegacion, 2, -1, False)
                    dbCmdSelectXMLDireccionesEntidad.Transaction = dbTrans
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXMLDireccionesEntidad, dSetResult, "DireccionDelegacion")

                    dbCmdSelectXmlColegiado = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdEntidadDelegacion, 2)
                    dbCmdSelectXmlColegiado.Transaction = dbTrans
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlColegiado, dSetResult, "ConfiguracionDelegacion")

                End If


            Else

                ' The connection is kept separately so that Finally can close it after the
                ' transaction.
                dbTransLocal = Database("DBCentral").OpenTransaction()
                dbConn = dbTransLocal.Connection

                dbCmdSelectXmlExpediente = Consultas.dbCmdSelectXMLExpediente(iObjetoUnico)
                dbCmdSelectXmlExpediente.Transaction = dbTransLocal
                Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlExpediente, dSetResult, TABLA_EXPEDIENTE)

                If dSetResult.Tables(TABLA_EXPEDIENTE).Rows.Count > 0 Then
                    iIdExpediente = dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("id_expediente")
                    iIdEntidadDelegacion = Database("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("expediente_codigo_archivo").Substring(0, 2)))
                Else
                    'error
                End If

                If iIdDocumento > 0 Then
                    'si sólo se quiere un documento en la copia
                    dbCmdSelectXmlDocumentos = Consultas.dbCmdSelectDocumentacionCopiaAutenticada(iIdcopia, 3)
                Else
                    dbCmdSelectXmlDocumentos = Consultas.dbCmdSelectDocumentacionCopiaAutenticada(iIdcopia, 2)
                End If
                ' Same table name and mode selection as in the caller-transaction branch.
                Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlDocumentos, dSetResult, "CopiaAutenticada")

                If dSetResult.Tables("CopiaAutenticada").Rows.Count > 0 Then
                Else
                    copia_autenticada = False
                End If


                Dim iIdEncargante As Integer = ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, True, False, False, 0)

                'Si sólo se quiere un documento en la copia
                If iIdDocumento > 0 Then
                    dbCmdSelectXmlDocumentos = Consultas.dbCmdSelectDocumentos(iIdExpediente, iIdDocumento)
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlDocumentos, dSetResult, TABLA_DOCUMENTOS)
                    dSetResult.Tables(TABLA_DOCUMENTOS).Columns.Add("Fecha_Registro")
                    ' Same single-document handling as above: a Fecha_Registro text column is
                    ' filled from row 0, and an empty result throws into the Catch.
                    dSetResult.Tables(TABLA_DOCUMENTOS).Rows(0).Item("Fecha_Registro") = dSetResult.Tables(TABLA_DOCUMENTOS).Rows(0).Item(FECHA_ENTRADA).ToShortDateString
                End If

                If copia_autenticada = False Then

                    dbCmdSelectXmlColegiado = Consultas.dbCmdSelectXmlColegiado(iIdColegiado)
                    dbCmdSelectXMLSituacionExpediente = Consultas.dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente(iObjetoUnico)
                    dbCmdSelectXMLDireccionesEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdEntidad.Value, 2, -1, False)
                    dbCmdSelectXMLEncargados = Consultas.dbCmdSelectXMLEncargantesEnExpedienteDeDocumentos(iIdExpediente, iIdEncargante, 200)


                    dbCmdSelectXmlColegiado.Transaction = dbTransLocal
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlColegiado, dSetResult, "Colegiado")

                    dbCmdSelectXMLDireccionesEntidad.Transaction = dbTransLocal
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXMLDireccionesEntidad, dSetResult, "DireccionColegiado")

                    dbCmdSelectXMLEncargados.Transaction = dbTransLocal
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXMLEncargados, dSetResult, TABLA_ENCARGANTES)

                    dbCmdSelectXMLSituacionExpediente.Transaction = dbTransLocal
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXMLSituacionExpediente, dSetResult, "Situacion")

                    dbCmdSelectXmlColegiado = Consultas.dbCmdSelectXMLNifEntidad(iIdEntidadDelegacion)
                    dbCmdSelectXmlColegiado.Transaction = dbTransLocal
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlColegiado, dSetResult, "Delegacion")

                    dbCmdSelectXMLDireccionesEntidad = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdEntidadDelegacion, 2, -1, False)
                    dbCmdSelectXMLDireccionesEntidad.Transaction = dbTransLocal
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXMLDireccionesEntidad, dSetResult, "DireccionDelegacion")

                    dbCmdSelectXmlColegiado = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdEntidadDelegacion, 2)
                    dbCmdSelectXmlColegiado.Transaction = dbTransLocal
                    Database("DBCentral").GetDataSetFromQuery(dbCmdSelectXmlColegiado, dSetResult, "ConfiguracionDelegacion")

                End If

                ' The transaction is committed only after every read has succeeded. The flag set
                ' next stops the Catch blocks from rolling it back if a later step fails.
                dbTransLocal.Commit()
                bTransLocalConfirmada = True
            End If

            'INFORMACION ADICIONAL EXCLUSIVA DE COAATs (fecha de aviso para pagos del seguro, cuota de visado proporcional...):

            If copia_autenticada = False Then

                ' Builds a one-row InfoAdicional table whose values are all strings. This part
                ' runs after either branch and outside any transaction.
                dtAdicional = New DataTable("InfoAdicional")
                dtAdicional.Columns.Add("Fecha_Aviso", Type.GetType("System.String"))
                dtAdicional.Columns.Add("Fecha_Aviso_Plazo_Primero", Type.GetType("System.String"))
                dtAdicional.Columns.Add("Descuento_Cuota_Por_No_Supervision_Tecnica", Type.GetType("System.String"))
                dtAdicional.Columns.Add("Pago_Contado", Type.GetType("System.String"))
                dtAdicional.Columns.Add("Suspendido", Type.GetType("System.String"))

                drAdicional = dtAdicional.NewRow
                ' Components are not zero-padded. For example, day 5 of month 3 becomes "5/3/"
                ' followed by the year.
                drAdicional("Fecha_Aviso") = Now.Day.ToString & "/" & Now.Month.ToString & "/" & Now.Year.ToString
                ' Adds PlazoDiasPagosAvisosDevengo_Primero days to the current time. For example,
                ' a setting of 30 on the 10th of a 31-day month gives the 9th of the next month. A
                ' missing or non-numeric setting makes CInt throw into the general Catch.
                drAdicional("Fecha_Aviso_Plazo_Primero") = Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Day.ToString & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Month.ToString & "/" & Now.AddDays(CInt(ConfigurationSettings.AppSettings.Get("PlazoDiasPagosAvisosDevengo_Primero"))).Year.ToString
                ' The economic-management component returns the colegiado's configured value for
                ' DescuentoNoSupervisionEstudio.
                drAdicional("Descuento_Cuota_Por_No_Supervision_Tecnica") = objNavision.DameValorTipoConfiguracionColegiado(ArqData.GetIdColegiadoFromIdEntidad(iIdEntidad.Value), TiposConfiguracionColegiado.DescuentoNoSupervisionEstudio)
                ' The entity's NIF is looked up and checked for cash payment. The flag is stored
                ' as "1" or "0".
                drAdicional("Pago_Contado") = IIf(objNavision.bCompruebaEntidadConPagoContado(objEntidad.GetNifDeEntidad(iIdEntidad.Value)), "1", "0")
                ' "1" when the treasury lookup returns at least one blocked-visado row for the
                ' entity's NIF, otherwise "0".
                drAdicional("Suspendido") = IIf(objNavision.dTableGetEntidadesVisadoBloqueadoTesoreria(objEntidad.GetNifDeEntidad(iIdEntidad.Value)).Rows.Count > 0, "1", "0")

                dtAdicional.Rows.Add(drAdicional)
                dSetResult.Tables.Add(dtAdicional)

                ' 27112013 Devolvemos las cuentas de los colegiados susceptibles al pago de cuotas demoradas para mostrar en la carta
                '' con su NIF, nombre y apellidos, código de cliente de Navision
                Try
                    ' Any failure here is swallowed, so the copy is still produced, only without
                    ' the debtor table. Copy is added instead of the table itself because a
                    ' DataTable can belong to only one DataSet.
                    Dim dtDeudores As DataTable = objNavision.dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiado)
                    dSetResult.Tables.Add(dtDeudores.Copy)
                Catch ex As Exception
                    ' error (no habrá información al respecto
                Finally

                End Try

            Else
                ' AcceptChanges follows Clear so that the emptied dataset carries no pending
                ' changes back to the caller.
                dSetResult.Tables.Clear()
                dSetResult.AcceptChanges()

            End If


        Catch exLog As Generic.Log.LogSavedException
            ' Rollback applies only to a local transaction that has not been committed; a
            ' caller-supplied transaction is left to the caller.
            If Not dbTransLocal Is Nothing AndAlso Not bTransLocalConfirmada Then
                dbTransLocal.Rollback()
            End If
            Throw exLog
        Catch ex As Exception
            If Not dbTransLocal Is Nothing AndAlso Not bTransLocalConfirmada Then
                dbTransLocal.Rollback()
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' Runs on every path. It closes the local transaction and its connection; both
            ' variables are Nothing when the caller supplied the transaction.
            Database("DBCentral").CloseTransaction(dbTransLocal)
            Database("DBCentral").CloseConnection(dbConn)
            dbCmdSelectXMLEncargados = Nothing
            dbCmdSelectXmlDocumentos = Nothing
            dbCmdSelectXmlColegiado = Nothing
            dbCmdSelectXMLSituacionExpediente = Nothing
            dbCmdSelectXMLDireccionesEntidad = Nothing
            ArqData = Nothing
            objNavision = Nothing
            docObject = Nothing
            objEntidad = Nothing
        End Try

    End Sub

#End Region


#Region "Firma de Usuarios"


    'Obtiene el siguiente número de orden anual de las firmas de usuario de un colegiado
    Public Function ObtenerNumOrdAnualLOrdenes() As Integer
        Try
            ' Passes Nothing, so the lookup runs without a transaction.
            Return ObtenerNumOrdAnualLOrdenes(Nothing)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try
    End Function


    'Obtiene el siguiente número de orden anual de las firmas de usuario de un colegiado
    Public Function ObtenerNumOrdAnualLOrdenes(ByVal dbTrans As IDbTransaction) As Integer
        Dim dbCmdSelect As IDbCommand
        Dim objData As Object

        Try
            ' Reads the current extreme order number through the caller's transaction when one is
            ' given, so numbers written earlier in that transaction are counted.
            dbCmdSelect = Consultas.dbCmdSelectSiguienteNumOrdAnualLOrdenes()
            dbCmdSelect.Transaction = dbTrans

            ' A Nothing result is taken to mean no entry exists yet, and the first number of the
            ' active mode is returned.
            objData = Database("DBCentral").GetScalarFromQuery(dbCmdSelect)
            ' With TORNERA set, numbering runs downward from -1; otherwise it runs
            ' upward from 1. A stored value of 7 gives 8 in the normal mode, and -7 gives -8
            ' in the other.
            If Not objData Is Nothing Then
                'Recupero el número de OrdAnual
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    Return CInt(objData) + 1
                Else
                    Return CInt(objData) - 1
                End If

            Else
                'Es el primer registro del Libro de Incidencias del expediente
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    Return 1
                Else
                    Return -1
                End If

            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not objData Is Nothing Then objData = Nothing
        End Try

    End Function



    'Obtener el Siguiente Id para el Libro de Ordenes
    Public Function ObtenerIdLibroDeOrdenes() As Integer

        Dim iIDLOrdenes As Integer

        Try
            ' Each call takes the next value of the SECUENCIA_LIBRO_ORDENES sequence. No
            ' transaction is involved.
            iIDLOrdenes = Database("DBCentral").Sequences.GetNextSequence(SECUENCIA_LIBRO_ORDENES)

            Return iIDLOrdenes

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function


    'Borra un registro en el Libro de Ordenes
    Public Function BorrarLibroDeOrdenes(ByVal iIdExpediente As Integer, ByVal iOrden As Integer) As Integer

        Dim iRegistrosBorrados As Integer

        Try
            ' Runs without a transaction and returns the affected row count; 0 means no entry
            ' matched the expediente and order.
            iRegistrosBorrados = Database("DBCentral").ExecuteQuery(Consultas.dbCmdDeleteLibroOrdenes(iIdExpediente, iOrden))

            Return iRegistrosBorrados
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    'Borra un registro en el Libro de Incidencias
    Public Function BorrarLibroDeIncidencias(ByVal iIdExpediente As Integer, ByVal iIncidencia As Integer) As Integer

        Dim iRegistrosBorrados As Integer

        Try
            ' Runs without a transaction and returns the affected row count; 0 means no entry
            ' matched the expediente and incident.
            iRegistrosBorrados = Database("DBCentral").ExecuteQuery(Consultas.dbCmdDeleteLibroIncidencias(iIdExpediente, iIncidencia))

            Return iRegistrosBorrados
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

#End Region

#Region "Historial de Encargantes en Expedientes de Colegio"

    Public Function DameHistorialDeEncargantes(ByVal iIdExpediente As Integer) As DataSet
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand

        Try
            ' Fills one table named TABLA_HISTORIAL_ENCARGANTES in a new DataSet. The command is
            ' disposed in Finally on every path.
            dbCmd = RegistroDocumental.Consultas.dbCmdSelectHist_Encargantes_Expediente(iIdExpediente)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_HISTORIAL_ENCARGANTES)
            Return dSet
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If
        End Try

    End Function

    Public Function DameHistorialDeColegiados(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataSet
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand
        Dim objDoc As New Documento

        Try
            ' iIdioma goes to the query together with the expediente id, and the result fills
            ' TABLA_HISTORIAL_COLEGIADOS.
            dbCmd = RegistroDocumental.Consultas.dbCmdSelectHist_Colegiados_Expediente(iIdExpediente, iIdioma)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_HISTORIAL_COLEGIADOS)
            Return dSet
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If
        End Try

    End Function

#End Region

#Region "Borrar todas las referencias al expediente"

    ''' <summary>
    ''' Deletes inside the caller's transaction and never commits or rolls back; the caller decides
    ''' from the return value. Returns the result of BorrarDocumentosDeExpediente. When that result
    ''' is not 1, the two safety-study deletes have already run in the transaction, but nothing
    ''' after the document step is touched.
    ''' </summary>
    Public Function BorrarExpediente(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer) As Integer
        Dim iResultado As Integer

        Try
            Utilidades.EjecutaDelete(iIdExpediente, "Estudios_Seguridad_Salud_Colegiados", ID_EXPEDIENTE, dbTrans)
            Utilidades.EjecutaDelete(iIdExpediente, "Estudios_Seguridad_Salud_Autores", ID_EXPEDIENTE, dbTrans)

            'BORRADO DE DOCUMENTOS DE LA TABLA DOCUMENTOS,DOCS-INFORMES,DATOS_ADJUNTOS
            iResultado = BorrarDocumentosDeExpediente(iIdExpediente, dbTrans)
            ' Dependent tables are cleared first and the Expedientes row last, so the parent row
            ' goes only after everything keyed to it.
            If iResultado = 1 Then
                Utilidades.EjecutaDelete(iIdExpediente, "ARQ_ObrasHabilitados", ID_EXPEDIENTE, dbTrans)
                Utilidades.EjecutaDelete(iIdExpediente, "Expedientes_Superficies", ID_EXPEDIENTE, dbTrans)
                Utilidades.EjecutaDelete(iIdExpediente, "Expedientes_Tipologias", ID_EXPEDIENTE, dbTrans)
                Utilidades.EjecutaDelete(iIdExpediente, TABLA_CARPETAS, ID_EXPEDIENTE, dbTrans)
                Utilidades.EjecutaDelete(iIdExpediente, "Expedientes_Tarifas", ID_EXPEDIENTE, dbTrans)
                Utilidades.EjecutaDelete(iIdExpediente, "Expedientes_Atributos", ID_EXPEDIENTE, dbTrans)
                Utilidades.EjecutaDelete(iIdExpediente, "CALC_Expedientes_Datos", ID_EXPEDIENTE, dbTrans)
                Utilidades.EjecutaDelete(iIdExpediente, "Libro_Incidencias", ID_EXPEDIENTE, dbTrans)
                ' The SECUENCIA_LIBRO_ORDENES constant is passed here as the table name;
                ' ObtenerIdLibroDeOrdenes uses the same constant as a sequence name.
                Utilidades.EjecutaDelete(iIdExpediente, SECUENCIA_LIBRO_ORDENES, ID_EXPEDIENTE, dbTrans)
                ' Matches on Id_Expediente_Rel, so rows in which this expediente is the related
                ' one are removed.
                Utilidades.EjecutaDelete(iIdExpediente, TABLA_EXPEDIENTES_RELACIONADOS, "Id_Expediente_Rel", dbTrans)
                ' The tables cleared here depend on TORNERA. In one mode
                ' Actualizaciones_Expedientes is cleared. In the other, the owner and
                ' observation tables are cleared.
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then Utilidades.EjecutaDelete(iIdExpediente, "Actualizaciones_Expedientes", ID_EXPEDIENTE, dbTrans)
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then Utilidades.EjecutaDelete(iIdExpediente, "Expedientes_propietarios", ID_EXPEDIENTE, dbTrans)
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    ' A failure deleting observations is ignored, so the remaining deletes in this
                    ' method still run.
                    Try
                        Utilidades.EjecutaDelete(iIdExpediente, "Expedientes_Observaciones_estudio", ID_EXPEDIENTE, dbTrans)
                    Catch ex_obs As Exception
                    End Try
                End If
                'Expediente
                Utilidades.EjecutaDelete(iIdExpediente, "Expedientes", ID_EXPEDIENTE, dbTrans)
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return iResultado

    End Function


    ''' <summary>
    ''' Result codes: -4 when the expediente is a parent of related expedientes (nothing is opened
    ''' or deleted), 1 on success, and any other value from the document step, which causes a
    ''' rollback.
    ''' </summary>
    Public Function BorrarExpediente(ByVal iIdExpediente As Integer) As Integer
        Dim dbTrans As IDbTransaction
        Dim bTransConfirmada As Boolean
        Dim dbConn As IDbConnection

        Dim iResultado As Integer

        Try
            ' The related-children check runs before any transaction is opened.
            If Not bEsPadreDeAlgunExpedienteRelacionado(iIdExpediente) Then
                dbTrans = Database("DBCentral").OpenTransaction
                dbConn = dbTrans.Connection

                Dim dSetTrabajandoFic As New DataSet
                Dim objDoc As New Documento
                ' Physical file paths and the expediente code are collected before the rows are
                ' deleted.
                dSetTrabajandoFic = objDoc.ObtenerRutasFicherosFisicos(iIdExpediente, 2, 1)
                Dim sCodExpediente As String
                sCodExpediente = objDoc.ObtenerCodigoExpediente(iIdExpediente)

                iResultado = BorrarExpediente(dbTrans, iIdExpediente)

                ' Files are removed only after the commit, so a rolled-back delete never loses
                ' files. If file removal throws, the flag already set skips the rollback while the
                ' rows stay deleted.
                If iResultado = 1 Then
                    'Commit
                    dbTrans.Commit()
                    bTransConfirmada = True

                    'CreaPerfiles= True DispositivoTrabajo = 2 (Expedientes) y Tipo = 1 (Trabajando)
                    If sCodExpediente <> "" Then
                        ' An empty code skips physical deletion; the database delete stands either
                        ' way.
                        objDoc.BorrarDocumentosYCarpetasFisicos(dSetTrabajandoFic, sCodExpediente, 2, 1, False)
                    End If
                Else

                    'Rollback
                    dbTrans.Rollback()

                End If
            Else

                iResultado = -4

            End If
        Catch exLog As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing AndAlso Not bTransConfirmada Then
                dbTrans.Rollback()
            End If
            Throw exLog
        Catch ex As Exception
            If Not dbTrans Is Nothing AndAlso Not bTransConfirmada Then
                dbTrans.Rollback()
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' Runs on every path, including -4, where both variables are still Nothing.
            Database("DBCentral").CloseTransaction(dbTrans)
            Database("DBCentral").CloseConnection(dbConn)
        End Try
        Return iResultado
    End Function

#Region "SubBorrados"

    Private Function bEsPadreDeAlgunExpedienteRelacionado(ByVal iIdExpediente As Integer) As Boolean
        Dim dbCmd As IDbCommand
        Dim iAlgunRelacionado As Integer
        Dim bRet As Boolean

        Try
            ' Counts the expedientes related to this one; any count above 0 makes it a parent and
            ' blocks deletion in BorrarExpediente.
            dbCmd = RegistroDocumental.Consultas.dbCmdSelectCountExpedientesRelacionados(iIdExpediente)
            iAlgunRelacionado = Database("DBCentral").GetScalarFromQuery(dbCmd)
            bRet = iAlgunRelacionado > 0
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try

        Return bRet
    End Function


#End Region

#End Region

End Class
