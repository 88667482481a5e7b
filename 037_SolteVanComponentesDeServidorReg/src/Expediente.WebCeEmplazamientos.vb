' Deletes site addresses from a case file and runs the business checks that guard inserting,
' updating and deleting those addresses or the case file itself. Each public delete method runs
' its checks in stages. Every check writes localized messages into a shared messages table and can
' set a shared ByRef flag to True; once the flag is set, later stages are skipped. The database
' delete runs inside a single transaction only while that flag is still False, and after the
' commit the remaining addresses are reloaded into the result DataSet. On every path, a copy of
' the messages table is added to that DataSet. Check methods log unexpected exceptions and rethrow
' them as LogSavedException, so the public methods catch that type to roll back and record the
' message without logging the error a second time.
Imports System.CodeDom
Imports Generic.Utilities
Imports Generic
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports Generic.Resources.LanguagesClass
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Security.SecurityFunctions
Imports System.Data.SqlClient
Imports System.Web.Mail

Imports Generic.EncryptedConfigurationSection

Imports Generic.WorkFlow
Imports PDF = iTextSharp.text.pdf
Imports Generic.Reports.ReportsClass

Imports SolteVan.ComponentesDeServidor.GestionEconomica

Imports System.Security.Cryptography
Imports sd_Constantes=SolteVan.ComponentesDeServidor.Constantes

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

   #Region " Gest. Domicilios/emplazamientos "

    ''' <summary>
    ''' Deletes one address, given by iIdDomicilio, from the case file. On success the returned
    ''' DataSet holds the addresses reloaded after the commit plus a copy of the messages table.
    ''' When a check blocks the delete or an exception occurs, the DataSet holds only the messages
    ''' table. The order of checks is: the case file can be operated on, then the address selection
    ''' checks, then the delete-specific checks, which run only when no earlier check raised a
    ''' blocking incident.
    ''' </summary>
    Public Function WebCeDeleteEmplazamientos(ByVal iIdExpediente As Integer, ByVal iIdDomicilio As Integer, ByVal iIdioma As Integer, _
                                              ByVal iIdEntidadPropietario As Integer, _
                                              ByVal bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataSet
        ' Created with New so the Finally block always has a table to copy. If
        ' CargarRecursosEnIdioma throws before the generated table replaces it, the caller still
        ' receives this empty table.
        Dim dTableMensajesProcesado As New DataTable
        Dim dsDirecciones As New DataSet
        ' Starts False. The check methods receive it ByRef and, in the checks shown here, only
        ' ever set it to True, so one failing stage blocks every later stage and the delete.
        Dim bHayIncidenciasQueImpidenGrabacion As Boolean
        Dim o_Entidad As New Entidad
        ' Both variables stay Nothing when a check blocks the delete. The Finally block still
        ' passes them to CloseTransaction and CloseConnection in that case.
        Dim defaultDBCentral As IDbConnection, Tran As IDbTransaction
        Try
            ' Loads the resources for the requested language before any message text is read from
            ' ResourcesPool, so every message added by the checks comes out in iIdioma.
            CargarRecursosEnIdioma(iIdioma)
            dTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()
            '*********************************************
            '***** Realizar Comprobaciones de negocio: Datos que se han consultado antes de borrar
            WebCeComprobacionesSelectExpedienteParaOperar(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, _
                                                          bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, _
                                                          iIdExpediente)
            ' Receives the address id as well as the case file id, and writes into the same
            ' messages table and flag as the previous check.
            WebCeComprobacionesSelectEmplazamiento(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, _
                                                   bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, _
                                                   iIdExpediente, iIdDomicilio)
            '***** Realizar Comprobaciones de negocio: Sólo si no hay fallos previos
            If Not bHayIncidenciasQueImpidenGrabacion Then
                ' Runs only when the earlier checks left the flag False. A case file that already
                ' failed therefore does not also trigger the visado-document lookup and the
                ' address count query.
                WebCeComprobacionesDeleteEmplazamiento(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, _
                                                       bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, _
                                                       iIdExpediente, iIdDomicilio)
            End If
            '*********************************************

            '*********************************************
            '***** Realizar Delete de datos: Sólo si no hay fallos previos
            If Not bHayIncidenciasQueImpidenGrabacion Then
                ' The transaction is opened only after every check has passed. Its connection is
                ' kept in defaultDBCentral so the Finally block can close it.
                Tran = Database.Item("DBCentral").OpenTransaction
                defaultDBCentral = Tran.Connection
                ' Passing Tran makes the delete run inside this transaction, so the rollback in
                ' the Catch blocks can undo it.
                o_Entidad.BorrarDomicilioDeEntidad(Tran _
                 , iIdExpediente, iIdDomicilio)

                ' The commit comes before the reload, so the address list returned to the caller
                ' is read after the delete has been committed.
                Tran.Commit()
                ' Fills dsDirecciones with the addresses still stored for the case file. The
                ' messages table is added next to them in the Finally block.
                WebCeGetDireccionesExpediente(iIdExpediente, dsDirecciones, iIdioma, "")

            End If
            '*********************************************
        Catch ex As Generic.Log.LogSavedException
            ' Rolls back only when a transaction was actually opened and still reports a
            ' connection. This covers a failure during the delete as well as a failure during the
            ' reload.
            If Not Tran Is Nothing Then
                If Not Tran.Connection Is Nothing Then Tran.Rollback()
            End If
            ' A LogSavedException has already been logged by the code that threw it, so only its
            ' message is recorded here.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Catch ex As Exception
            If Not Tran Is Nothing Then
                If Not Tran.Connection Is Nothing Then Tran.Rollback()
            End If
            ' Any other exception is written to the log file first and then recorded as an error
            ' message for the caller.
            LogServer.SaveErrorInLogFile(ex)
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Finally
            ' Runs on every path: success, a blocked check, or an exception.
            Database.Item("DBCentral").CloseTransaction(Tran)
            Database.Item("DBCentral").CloseConnection(defaultDBCentral)
            ' A copy is added because a DataTable can belong to only one DataSet. The copy carries
            ' every message gathered so far, including those from a failed check.
            dsDirecciones.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        ' The caller reads both the address rows and the processing messages from this one
        ' DataSet.
        Return dsDirecciones
    End Function
    ''' <summary>
    ''' Batch overload: deletes every address listed in dTableEmplazamientos, reading each id from
    ''' its id_domicilio column. It skips the single-address selection check. All deletes share one
    ''' transaction, so a failure on any row rolls back the rows already deleted in the same call.
    ''' </summary>
    Public Function WebCeDeleteEmplazamientos(ByVal iIdExpediente As Integer, ByVal dTableEmplazamientos As DataTable, ByVal iIdioma As Integer, _
                                              ByVal iIdEntidadPropietario As Integer, _
                                              ByVal bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim dsDirecciones As New DataSet
        Dim bHayIncidenciasQueImpidenGrabacion As Boolean
        Dim o_Entidad As New Entidad
        Dim defaultDBCentral As IDbConnection, Tran As IDbTransaction
        Try
            CargarRecursosEnIdioma(iIdioma)
            ' Replaces the empty table with the structure that WebCeMensajesProcesadoNuevoRegistro
            ' writes into. The Finally block copies whichever table is current.
            dTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()
            '*********************************************
            '***** Realizar Comprobaciones de negocio: Datos que se han consultado antes de borrar
            WebCeComprobacionesSelectExpedienteParaOperar(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, _
                                                          bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, _
                                                          iIdExpediente)
            '***** Realizar Comprobaciones de negocio: Sólo si no hay fallos previos
            If Not bHayIncidenciasQueImpidenGrabacion Then
                ' Compares the number of rows requested for deletion with the number of addresses
                ' stored, and blocks a delete that would remove them all.
                WebCeComprobacionesDeleteEmplazamientos(dTableMensajesProcesado, bHayIncidenciasQueImpidenGrabacion, _
                                                       bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, _
                                                       iIdExpediente, dTableEmplazamientos)
            End If
            '*********************************************

            '*********************************************
            '***** Realizar Delete de datos: Sólo si no hay fallos previos
            If Not bHayIncidenciasQueImpidenGrabacion Then
                ' Opened only after every check has passed, the same as in the single-address
                ' overload.
                Tran = Database.Item("DBCentral").OpenTransaction
                defaultDBCentral = Tran.Connection
                ' Each row must hold an id_domicilio that CInt can convert. A DBNull value throws
                ' InvalidCastException, which reaches the Catch block and rolls back every delete
                ' made so far.
                For Each drDir As DataRow In dTableEmplazamientos.Rows
                    o_Entidad.BorrarDomicilioDeEntidad(Tran _
                                                       , iIdExpediente, CInt(drDir("id_domicilio")))
                Next

                ' A single commit after the loop makes the batch all-or-nothing. Example: with
                ' three rows, a failure on the third undoes the first two.
                Tran.Commit()
                WebCeGetDireccionesExpediente(iIdExpediente, dsDirecciones, iIdioma, "")

            End If
            '*********************************************
        Catch ex As Generic.Log.LogSavedException
            ' Same rollback rule as the single-address overload: only when a transaction exists
            ' and still has a connection.
            If Not Tran Is Nothing Then
                If Not Tran.Connection Is Nothing Then Tran.Rollback()
            End If
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Catch ex As Exception
            If Not Tran Is Nothing Then
                If Not Tran.Connection Is Nothing Then Tran.Rollback()
            End If
            ' Unexpected errors are logged here, while LogSavedException errors were already
            ' logged by the check that raised them.
            LogServer.SaveErrorInLogFile(ex)
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Finally
            ' Closes the transaction and the connection even when the checks blocked the delete
            ' and neither was opened.
            Database.Item("DBCentral").CloseTransaction(Tran)
            Database.Item("DBCentral").CloseConnection(defaultDBCentral)
            ' The message table copy is added on every path, so the caller can always inspect the
            ' messages.
            dsDirecciones.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return dsDirecciones
    End Function


#End Region

   #Region "Comprobaciones Negocio"
    'Tb las específicas a las que llamo desde procedimientos relacionados
    Private Sub WebCeComprobacionesInsertUpdateEmplazamiento(ByRef dTableMensajesProcesado As DataTable, _
                                ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, _
                                ByVal bIgnorarObservaciones As Boolean, _
                                ByVal iIdioma As Byte, _
                                ByVal iIdEntidadPropietario As Integer, _
                                ByVal iIdExpediente As Integer, _
                                ByVal dTableDirecciones As DataTable)
        Dim dsDirecciones As New DataSet
        Dim dTableDirEnBBDD As DataTable
        Dim drDirectionFromClient, drDomEnBBDD As DataRow
        Dim m_DocsExpediente As New Documento
        Dim idTipoTextoRespuesta As String
        Dim dbCmdDomicilios As IDbCommand
        ' A value greater than zero from the document lookup means the case file already has a
        ' visado document.
        Dim idTipoDocVisado As Byte
        Dim bExist As Boolean
        Dim iIdMunSeleccionado As Integer

        Try

            '******************************************************************
            ' Si existe documento visado en el expediente => Error
            ' Nota: Una cosa son visados Declaración responsable urbanismo 
            If iIdExpediente > 0 Then
                idTipoDocVisado = m_DocsExpediente.DameUltimoDocumentoVisadoDeExpediente(iIdExpediente)
                If idTipoDocVisado > 0 Then
                    idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextExisteTrabajoTramitadoEnExpediente", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                    bHayIncidenciasQueImpidenGrabacion = True
                    ' Leaves at once, so none of the address checks run. The Finally block still
                    ' releases the local objects.
                    Exit Sub
                End If
            End If
            '******************************************************************
            
            '******************************************************************
            'Si no existe expediente (a nivel de edición no existe aún), aviso que hay que poner como minimo una dirección
            If iIdExpediente = 0 And Not dTableDirecciones Is Nothing AndAlso dTableDirecciones.Rows.Count = 0 Then
                idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextNoSeindicoEmplazamiento", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                bHayIncidenciasQueImpidenGrabacion = True
            End If
            '******************************************************************

            If Not dTableDirecciones Is Nothing AndAlso dTableDirecciones.Rows.Count <> 0 Then
                '******************************************************************
                For Each drDirectionFromClient In dTableDirecciones.Rows
                    bExist = False
                    ' A DBNull or non-positive id_domicilio marks a new address, which has nothing
                    ' to look up.
                    If drDirectionFromClient("id_domicilio") IsNot DBNull.Value AndAlso drDirectionFromClient("id_domicilio") > 0 Then
                        ' ExisteIdEmplazamiento returning 0 is read as "not found". Any other
                        ' value counts as found.
                        bExist = IIf(ExisteIdEmplazamiento(iIdExpediente, drDirectionFromClient("id_domicilio")) = 0, False, True)
                        If bExist = False Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, ResourcesPool.GetStringServidor("TextExpedientesNoExisteIdEmplazamiento", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)) & " " & drDirectionFromClient("id_domicilio").ToString)
                            bHayIncidenciasQueImpidenGrabacion = True
                        End If
                    End If
                Next
                '******************************************************************

                '******************************************************************
                'La dirección la cogemos de tantos posibles linea tienen de dirección => Si hacemos un insert que haya calle (como mínimo lo resto son coletillas)
                For Each drDirectionFromClient In dTableDirecciones.Rows
                    ' Every row needs a street, which may be neither DBNull nor empty. Exit For
                    ' stops at the first offending row, so at most one street message is added.
                    If drDirectionFromClient("calle") Is DBNull.Value OrElse drDirectionFromClient("calle") = "" Then
                        idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextNoSeindicoCalle", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                        bHayIncidenciasQueImpidenGrabacion = True
                        Exit For
                    End If
                Next
                '******************************************************************

                '******************************************************************
                '*** CONSULTAMOS PARA CRUZAR DATOS PARA VER QUE SI TIENE DIRECCIÓN CON DATOS QUE SE CRUZEN DE MUNICIPIO *****
                'Obtenemos los datos enviados por el cliente y las direcciones que existen en BBDD en este expediente
                iIdMunSeleccionado = 0
                ' The whole municipality cross-check depends on the first client row. When that
                ' row has no id_municipio, this block is skipped, including the per-row
                ' missing-municipality message at 240.
                If dTableDirecciones.Rows(0).Item("id_municipio") IsNot DBNull.Value Then
                    If iIdExpediente > 0 Then
                        ' Reads the addresses stored for an existing case file, or passes -1 when
                        ' the id is 0 or less.
                        dbCmdDomicilios = dbCmdSelectDomiciliosCeWeb(iIdExpediente, 2)
                    Else
                        dbCmdDomicilios = dbCmdSelectDomiciliosCeWeb(-1, 2)
                    End If

                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDomicilios, dsDirecciones, TABLA_DIRECCIONES)
                    ' Works on a copy so the merge edits below do not touch dsDirecciones.
                    dTableDirEnBBDD = dsDirecciones.Tables(TABLA_DIRECCIONES).Copy

                    'Si lo del cliente tiene valor en id_domicilio, lo mezclamos con lo que hay en BBDD para comprobaciones denegocio
                    'Si no tiene valor en id_domicilio es que es un nuevo registro
                    For Each drDirectionFromClient In dTableDirecciones.Rows
                        If drDirectionFromClient("id_municipio") Is DBNull.Value Then
                            idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextNoSeindicoMunicipio", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                            bHayIncidenciasQueImpidenGrabacion = True
                        End If
                        If drDirectionFromClient("id_domicilio") IsNot DBNull.Value AndAlso drDirectionFromClient("id_domicilio") > 0 Then
                            ' Ids that are not among the stored rows are not merged. Those ids
                            ' were already reported by the existence check above.
                            If dTableDirEnBBDD.Select("id_domicilio=" & drDirectionFromClient("id_domicilio")).Length > 0 Then
                                dTableDirEnBBDD.Select("id_domicilio=" & drDirectionFromClient("id_domicilio"))(0).Item("id_concello") = drDirectionFromClient("id_municipio")
                            End If
                        Else
                            ' Rows.Add fills the first two columns in order, with the case file id
                            ' and 0. The municipality is set on the next line and the remaining
                            ' columns stay null.
                            drDomEnBBDD = dTableDirEnBBDD.Rows.Add(iIdExpediente, 0)
                            drDomEnBBDD("id_concello") = drDirectionFromClient("id_municipio")
                        End If
                    Next
                    'Obtenemos el primer municipio con el que daremos por bueno el resto
                    '----------------------------------------------------------------------
                    iIdMunSeleccionado = dTableDirecciones.Rows(0).Item("id_municipio")

                    'En la tabla existente en BBDD
                    For Each drDomEnBBDD In dTableDirEnBBDD.Rows
                        ' Rows whose id_concello is DBNull are ignored. Exit For adds a single
                        ' message however many rows differ.
                        If Not drDomEnBBDD("id_concello") Is DBNull.Value AndAlso drDomEnBBDD("id_concello") <> iIdMunSeleccionado Then
                            idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextNoSepermitenDosMunicipiosEnExpediente", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                            bHayIncidenciasQueImpidenGrabacion = True
                            Exit For
                        End If
                    Next

                End If
                '******************************************************************

                If Not bHayIncidenciasQueImpidenGrabacion Then

                    '******************************************************************
                    'Longitud ha de sernumerica
                    For Each drDirectionFromClient In dTableDirecciones.Rows
                        ' A longitude is accepted when it is DBNull, empty or numeric. Example:
                        ' "-8.54" passes and "8,5O" fails. Exit For adds at most one message.
                        If drDirectionFromClient("longitud") IsNot DBNull.Value AndAlso Not drDirectionFromClient("longitud") = "" AndAlso Not IsNumeric(drDirectionFromClient("longitud")) Then
                            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, ResourcesPool.GetStringServidor("TextLongitud", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)) & " debe ser numérica")
                            Exit For
                        End If
                    Next
                    '******************************************************************

                    '******************************************************************
                    'Latitud ha de sernumerica
                    If Not bHayIncidenciasQueImpidenGrabacion Then
                        ' Latitude follows the same rule as longitude, and a failure here also
                        ' sets the flag and stops at the first bad row.
                        For Each drDirectionFromClient In dTableDirecciones.Rows
                            If drDirectionFromClient("latitud") IsNot DBNull.Value AndAlso Not drDirectionFromClient("latitud") = "" AndAlso Not IsNumeric(drDirectionFromClient("latitud")) Then
                                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, ResourcesPool.GetStringServidor("TextLatitud", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)) & " debe ser numérica")
                                bHayIncidenciasQueImpidenGrabacion = True
                                Exit For
                            End If
                        Next
                    End If
                    '******************************************************************

                    If Not bIgnorarObservaciones Then
                    End If

                    ' Reached only when latitude and the earlier checks raised no blocking
                    ' incident.
                    If Not bHayIncidenciasQueImpidenGrabacion Then
                        '******************************************************************
                        'Georeferencia requerida. No imposibilita que se de de alta la entidad, pero si que los trabajos 
                        'puedan ser aprobados. 
                        For Each drDirectionFromClient In dTableDirecciones.Rows
                            ' Because Not and And bind tighter than OrElse and Or, this reads as:
                            ' (georeference missing, or its length is neither 14 nor 20) And
                            ' (latitude missing or non-numeric Or longitude missing or
                            ' non-numeric). Example: an empty georeference with latitude "43.1"
                            ' and longitude "-8.5" raises nothing. A 14-character georeference
                            ' raises nothing whatever the coordinates are.
                            If ((Not (drDirectionFromClient("georeferencia") IsNot DBNull.Value AndAlso Not drDirectionFromClient("georeferencia") = "")) OrElse Not (drDirectionFromClient("georeferencia").ToString.Length = 14) And Not (drDirectionFromClient("georeferencia").ToString.Length = 20)) _
                            And (((drDirectionFromClient("latitud") Is DBNull.Value OrElse drDirectionFromClient("latitud") = "") OrElse Not IsNumeric(drDirectionFromClient("latitud"))) _
                            Or ((drDirectionFromClient("longitud") Is DBNull.Value OrElse drDirectionFromClient("longitud") = "") OrElse Not IsNumeric(drDirectionFromClient("longitud")))) Then
                                idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextNoSeindicoGeoreferencia", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)) & " El emplazamiento se ha guardado, pero la georeferencia deberá ser informada antes del visado. Es necesaria para que los trabajos puedan ser aprobados. "
                                ' Added as AvisoModificable rather than ErrorIncidencia. The next
                                ' line still sets the flag, and Exit For limits the warning to one
                                ' per request.
                                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.AvisoModificable, idTipoTextoRespuesta)
                                bHayIncidenciasQueImpidenGrabacion = True
                                Exit For
                            End If
                        Next
                        '******************************************************************
                    End If
                End If
            End If

        Catch exLog As Generic.Log.LogSavedException
            ' Records the message and rethrows the LogSavedException unchanged, because it has
            ' already been logged.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, exLog.Message)
            Throw exLog
        Catch ex As Exception
            ' Any other exception is recorded, logged once here, and replaced by a
            ' LogSavedException so callers know logging is done.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' Releases the local references on every path, including the early Exit Sub.
            m_DocsExpediente = Nothing
            dsDirecciones = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Check for deleting a single address. It blocks when the case file has a visado document, and
    ''' it blocks when only one address remains. Unlike the batch check, it queries documents
    ''' without first testing that the id is positive.
    ''' </summary>
    Private Sub WebCeComprobacionesDeleteEmplazamiento(ByRef dTableMensajesProcesado As DataTable, _
                                           ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, _
                                           ByVal bIgnorarObservaciones As Boolean, _
                                           ByVal iIdioma As Byte, _
                                           ByVal iIdEntidadPropietario As Integer, _
                                           ByVal iIdExpediente As Integer, _
                                           ByVal iIdDomicilio As Integer)
        Dim dsDirecciones As New DataSet
        Dim idTipoTextoRespuesta As String
        Dim idTipoDocVisado As Byte
        Dim m_DocsExpediente As New Documento

        Try

            '******************************************************************
            ' Si existe documento visado en el expediente => Error
            ' Nota: Una cosa son visados Declaración responsable urbanismo 
            idTipoDocVisado = m_DocsExpediente.DameUltimoDocumentoVisadoDeExpediente(iIdExpediente)
            If idTipoDocVisado > 0 Then
                idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextExisteTrabajoTramitadoEnExpediente", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                bHayIncidenciasQueImpidenGrabacion = True
                Exit Sub
            End If

            '******************************************************************
            'Si sólo queda un emplazamiento, no se permite borrarlo
            WebCeGetDireccionesExpediente(iIdExpediente, dsDirecciones, iIdioma, "")
            ' Tables(0) is the table that WebCeGetDireccionesExpediente fills. Example: with two
            ' stored addresses the delete may go ahead; with exactly one it is blocked. A count of
            ' 0 is not blocked by this check.
            If dsDirecciones.Tables(0).Rows.Count = 1 Then
                idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextDebeExistirEmplazamiento", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                bHayIncidenciasQueImpidenGrabacion = True
            End If
            '******************************************************************

        Catch exLog As Generic.Log.LogSavedException
            ' In these delete checks, exceptions are recorded as ErrorNoModificable messages,
            ' whereas the insert/update check uses WebCeMensajesProcesadoError.
            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorNoModificable, exLog.Message)
            Throw exLog
        Catch ex As Exception
            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorNoModificable, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            ' Logs here and throws a new LogSavedException, so the public delete method records
            ' the message without logging it again.
            Throw New Generic.Log.LogSavedException()
        Finally
            m_DocsExpediente = Nothing
            dsDirecciones = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Check for a batch delete. It blocks when the case file has a visado document, and it blocks
    ''' when the batch would remove as many addresses as are stored.
    ''' </summary>
    Private Sub WebCeComprobacionesDeleteEmplazamientos(ByRef dTableMensajesProcesado As DataTable, _
                                                       ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, _
                                                       ByVal bIgnorarObservaciones As Boolean, _
                                                       ByVal iIdioma As Byte, _
                                                       ByVal iIdEntidadPropietario As Integer, _
                                                       ByVal iIdExpediente As Integer, _
                                                       ByVal dTableDirecciones As DataTable)
        Dim dsDirecciones As New DataSet
        Dim idTipoTextoRespuesta As String
        Dim idTipoDocVisado As Byte
        Dim m_DocsExpediente As New Documento

        Try
            '******************************************************************
            ' Si existe documento visado en el expediente => Error
            ' Nota: Una cosa son visados Declaración responsable urbanismo 
            If iIdExpediente > 0 Then
                idTipoDocVisado = m_DocsExpediente.DameUltimoDocumentoVisadoDeExpediente(iIdExpediente)
                If idTipoDocVisado > 0 Then
                    idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextExisteTrabajoTramitadoEnExpediente", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                    bHayIncidenciasQueImpidenGrabacion = True
                    Exit Sub
                End If
            End If
            '******************************************************************

            '******************************************************************
            'Si se borran todos los emplazamientos, no se permite
            WebCeGetDireccionesExpediente(iIdExpediente, dsDirecciones, iIdioma, "")
            If dsDirecciones.Tables(0).Rows.Count >= 0 And dTableDirecciones.Rows.Count >= 0 Then
                ' The decision compares the two row counts. Example: with 3 stored addresses, a
                ' request for 3 is blocked and a request for 2 is allowed.
                If dsDirecciones.Tables(0).Rows.Count = dTableDirecciones.Rows.Count Then
                    idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextDebeExistirEmplazamiento", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                    bHayIncidenciasQueImpidenGrabacion = True
                End If
            End If
            '******************************************************************

        Catch exLog As Generic.Log.LogSavedException
            ' Same exception handling as the single-address check: ErrorNoModificable messages,
            ' with the error logged only once.
            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorNoModificable, exLog.Message)
            Throw exLog
        Catch ex As Exception
            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorNoModificable, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            m_DocsExpediente = Nothing
            dsDirecciones = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Check for deleting a whole case file. The case file must hold no document in any state,
    ''' visado or not.
    ''' </summary>
    Private Sub WebCeComprobacionesDeleteExpediente(ByRef dTableMensajesProcesado As DataTable, _
                                                        ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, _
                                                        ByVal bIgnorarObservaciones As Boolean, _
                                                        ByVal iIdioma As Byte, _
                                                        ByVal iIdEntidadPropietario As Integer, _
                                                        ByVal iIdExpediente As Integer)
        Dim dsDirecciones As New DataSet
        Dim idTipoTextoRespuesta As String
        Dim idUlimoDocVisado As Byte
        Dim m_DocsExpediente As New Documento

        Try
            '******************************************************************
            ' Si existe documento en el expediente (en estado que sea) => Error
            If iIdExpediente > 0 Then
                ' Reads the id_documento field through DameValorCampoEnDocumento. A result greater
                ' than zero is taken to mean the case file has at least one document.
                idUlimoDocVisado = m_DocsExpediente.DameValorCampoEnDocumento(iIdExpediente, 0, "id_documento")
                If idUlimoDocVisado > 0 Then
                    idTipoTextoRespuesta = ResourcesPool.GetStringServidor("TextExisteTrabajoEnExpedienteQueImpidesueliminacion", CType(iIdioma, Generic.Resources.LanguagesClass.Languages))
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorIncidencia, idTipoTextoRespuesta)
                    bHayIncidenciasQueImpidenGrabacion = True
                    ' Exit Sub is the only blocking outcome, and a non-positive case file id
                    ' passes without any query.
                    Exit Sub
                End If
            End If
            '******************************************************************

        Catch exLog As Generic.Log.LogSavedException
            ' Records the already-logged message as ErrorNoModificable and rethrows it unchanged.
            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorNoModificable, exLog.Message)
            Throw exLog
        Catch ex As Exception
            ' Unexpected errors are recorded, logged once, and replaced by a LogSavedException for
            ' the caller.
            WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorNoModificable, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            m_DocsExpediente = Nothing
            dsDirecciones = Nothing
        End Try
    End Sub
   #End Region

End Class
