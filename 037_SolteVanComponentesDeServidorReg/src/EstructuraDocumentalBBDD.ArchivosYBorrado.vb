#Region "Importaciones"
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Log.Server

#End Region

Partial Friend Class EstructuraDocumentalBBDD


#Region "Archivos"

    ''' <summary>
    ''' Función que permite insertar un archivo como una transacción
    ''' </summary>
    ''' <param name="iIdArchivo">Identificador del archivo que se va a insertar</param>
    ''' <param name="iIdEstructura">Identificador de la estructura documental en la que se va a insertar el archivo</param>
    ''' <param name="sRuta">Ruta en el servidor del archivo que se va a insertar</param>
    ''' <param name="iEstadoInformatico">Código del estado en el que se encuentra el archivo</param>
    ''' <param name="iIdTipoArchivo">Identificador del tipo de archivo que permite clasificar los archivos por temas funcionales</param>
    ''' <param name="iIdEstatusVerificado">Identificador de la tabla estatus que permite controlar el flujo de verificación de un archivo. 
    ''' La tabla tendrá los siguientes datos:</br>
    ''' <table>
    ''' <thead>
    ''' <tr style="background-color: rgb(228, 228, 228);">
    ''' <th>Identificador</th>
    ''' <th>Descripción</th>
    ''' </tr>
    ''' </thead>
    ''' <tbody>
    ''' <tr>
    ''' <td align="center">1</td>
    ''' <td align="justify">Pendiente de verificar</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">2</td>
    ''' <td align="justify">Pendiente de revisión</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">3</td>
    ''' <td align="justify">Devuelto</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">4</td>
    ''' <td align="justify">Verificado</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">5</td>
    ''' <td align="justify">Aceptado</td>
    ''' </tr>
    ''' </tbody>
    ''' </table>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></param>
    Public Function InsertarArchivoEnTransaccion(ByVal iIdArchivo As Integer, ByVal iIdEstructura As Integer, ByVal sRuta As String, _
                                                ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, ByVal iIdEstatusVerificado As Number, _
                                                ByVal iIdEntradaArchivo As Number, ByVal iIdFormato As Generic.ServiceComponents.Number, ByVal sUsuarioValidacion As String, ByVal oFechaValidacion As Object, _
                                                ByVal iIdElementoFirmado As Number, ByVal oAuditValues() As Object, ByVal dbTrans As System.Data.IDbTransaction) As Integer
        ' The caller supplies both the archive id and the transaction. Nothing here commits or
        ' rolls back, so a failure leaves the transaction for the caller to roll back.
        Dim dbCmdInsArchivo As System.Data.IDbCommand
        Dim dbCmdInsEstrDocumentalArchivos As System.Data.IDbCommand
        Dim dbCmdInsHistoricoEnvios As System.Data.IDbCommand
        Try
            dbCmdInsArchivo = ConsultasEstructuras.dbCmdInsertArchivo(iIdArchivo, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues)
            dbCmdInsArchivo.Transaction = dbTrans
            dbCmdInsEstrDocumentalArchivos = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdArchivo, oAuditValues)
            dbCmdInsEstrDocumentalArchivos.Transaction = dbTrans
            dbCmdInsHistoricoEnvios = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdArchivo, oAuditValues)
            dbCmdInsHistoricoEnvios.Transaction = dbTrans

            ' The order matters: the archive row first, then its link to the structure, then the
            ' first submission history row, all for the same iIdArchivo.
            Database("DBCentral").ExecuteQuery(dbCmdInsArchivo)

            Database("DBCentral").ExecuteQuery(dbCmdInsEstrDocumentalArchivos)
            'Primera Fase del papel electrónico.
            Database("DBCentral").ExecuteQuery(dbCmdInsHistoricoEnvios)
        Catch ex As Generic.Log.LogSavedException
            ' An exception that was already logged is passed on unchanged. Any other exception is
            ' logged once below and replaced by LogSavedException.
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        ' The returned value is always the iIdArchivo that was passed in.
        Return iIdArchivo

    End Function

#End Region


    '''<summary>
    '''Función que permite insertar un archivo en el componente documental
    '''</summary>
    '''<param name="iIdEstructura">Identificador de la estructura documental en la que se va a insertar el archivo</param>
    '''<param name="sRuta">Ruta en el servidor del archivo que se va a insertar</param>
    '''<param name="iEstadoInformatico">Código del estado en el que se encuentra el archivo</param>
    '''<param name="iIdTipoArchivo">Identificador del tipo de archivo que permite clasificar los archivos por temas funcionales</param>
    ''' <param name="iIdEstatusVerificado">Identificador de la tabla estatus que permite controlar el flujo de verificación de un archivo. 
    ''' La tabla tendrá los siguientes datos:</br>
    ''' <table>
    ''' <thead>
    ''' <tr style="background-color: rgb(228, 228, 228);">
    ''' <th>Identificador</th>
    ''' <th>Descripción</th>
    ''' </tr>
    ''' </thead>
    ''' <tbody>
    ''' <tr>
    ''' <td align="center">1</td>
    ''' <td align="justify">Pendiente de verificar</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">2</td>
    ''' <td align="justify">Pendiente de revisión</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">3</td>
    ''' <td align="justify">Devuelto</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">4</td>
    ''' <td align="justify">Verificado</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">5</td>
    ''' <td align="justify">Aceptado</td>
    ''' </tr>
    ''' </tbody>
    ''' </table>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></param>
    '''<returns>Entero con el identificador interno asignado al archivo una vez insertado</returns>
    Public Function InsertarArchivo(ByVal iIdEstructura As Integer, ByVal sRuta As String, _
                                        ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, ByVal iIdEstatusVerificado As Number, _
                                        ByVal iIdEntradaArchivo As Number, ByVal iIdFormato As Generic.ServiceComponents.Number, ByVal sUsuarioValidacion As String, ByVal oFechaValidacion As Object, _
                                        ByVal iIdElementoFirmado As Number, ByVal oAuditValues() As Object) As Integer
        Dim dbTrans As System.Data.IDbTransaction = Nothing
        Dim dbConn As System.Data.IDbConnection = Nothing
        Dim iIdArchivo As Integer
        Dim dbCmdInsArchivo As System.Data.IDbCommand
        Dim dbCmdInsEstrDocumentalArchivos As System.Data.IDbCommand
        Dim dbCmdInsHistoricoEnvios As System.Data.IDbCommand
        Try
            ' This overload owns its transaction. It opens the transaction, commits it only after
            ' all three inserts succeed, and rolls it back on any failure.
            dbTrans = Database("DBCentral").OpenTransaction
            ' The connection is captured right after opening, because an ADO.NET transaction that
            ' has been committed or rolled back may no longer report its connection. The Finally
            ' block needs it to close the connection.
            dbConn = dbTrans.Connection
            ' The archive id is taken from the Archivos sequence before any insert, because all
            ' three commands use it.
            iIdArchivo = Database("DBCentral").Sequences.GetNextSequence("Archivos")
            dbCmdInsArchivo = ConsultasEstructuras.dbCmdInsertArchivo(iIdArchivo, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues)
            dbCmdInsArchivo.Transaction = dbTrans
            dbCmdInsEstrDocumentalArchivos = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdArchivo, oAuditValues)
            dbCmdInsEstrDocumentalArchivos.Transaction = dbTrans
            dbCmdInsHistoricoEnvios = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdArchivo, oAuditValues)
            dbCmdInsHistoricoEnvios.Transaction = dbTrans

            ' The archive row is inserted first. The link row and the history row that follow both
            ' carry the same iIdArchivo.
            Database("DBCentral").ExecuteQuery(dbCmdInsArchivo)
            Database("DBCentral").ExecuteQuery(dbCmdInsEstrDocumentalArchivos)
            'Primera Fase del papel electrónico.
            Database("DBCentral").ExecuteQuery(dbCmdInsHistoricoEnvios)
            dbTrans.Commit()
        Catch ex As Generic.Log.LogSavedException
            ' dbTrans is Nothing when OpenTransaction itself failed, so there is nothing to roll
            ' back.
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If
            ' An exception that was already logged is rethrown as it is, so it is not written to
            ' the log twice.
            Throw ex
        Catch ex As Exception
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If
            ' Any other exception is logged here and replaced by LogSavedException. Callers only
            ' receive that type, not the original error.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The transaction and connection are closed on every path, including after a
            ' successful commit.
            Database("DBCentral").CloseTransaction(dbTrans)
            Database("DBCentral").CloseConnection(dbConn)
        End Try

        Return iIdArchivo
    End Function

    ''' <summary>
    ''' Función que inserta una carpeta interna en la tabla de trabajos profesionales
    ''' fases por estructura documental
    ''' </summary>
    ''' <param name="iIdfase">Identificador interno de la fase que se asigna a la carpeta</param>
    ''' <param name="iIdEstructura">Identificador interno que se asigna a la carpeta</param>
    ''' <param name="iIdEstructuraPadre">Identificador interno de la estructura documental donde se guardará la carpeta</param>
    ''' <param name="sDescripcion">Descripción de la carpeta que se va a dar de alta</param>
    ''' <param name="iOrdinal">Orden que ocupa la carpeta dentro de su ubicación</param>
    ''' <param name="oAuditValues">Array con los valores de las columnas de auditoría</param>
    ''' <remarks>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></remarks>
    Public Sub InsertarCarpetaFaseTemporalEnTransaccion(ByVal iIdfase As Integer, _
                                                ByVal iIdEstructura As Integer, _
                                                ByVal iIdEstructuraPadre As Integer, _
                                                ByVal sDescripcion As String, _
                                                ByVal iOrdinal As Integer, _
                                                ByVal oAuditValues() As Object, ByVal dbTrans As System.Data.IDbTransaction)
        Dim dbCmdInsTpFases As System.Data.IDbCommand
        Dim dbCmdInsTpFasesEstructura As System.Data.IDbCommand
        Try
            ' The ordinal is passed as text because this command builds the phase with a string
            ' ordinal. For example, 3 becomes "3".
            dbCmdInsTpFases = ConsultasEstructuras.dbCmdInsertTpFases(iIdfase, sDescripcion, CStr(iOrdinal), oAuditValues)
            dbCmdInsTpFases.Transaction = dbTrans
            ' The phase is linked to iIdEstructuraPadre, the structure where the folder is placed.
            dbCmdInsTpFasesEstructura = ConsultasEstructuras.dbCmdInsertTpFasesEstructuraDocumental(iIdEstructuraPadre, iIdfase, oAuditValues)
            dbCmdInsTpFasesEstructura.Transaction = dbTrans

            ' The phase row is inserted before the link row that refers to it through iIdfase.
            Database("DBCentral").ExecuteQuery(dbCmdInsTpFases)
            Database("DBCentral").ExecuteQuery(dbCmdInsTpFasesEstructura)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Función que permite insertar un archivo en el componente documental
    ''' </summary>
    ''' <param name="dbTrans">Transacción en la que se realiza la inserción</param>
    ''' <param name="iIdEstructura">Identificador de la estructura documental en la que se va a insertar el archivo</param>
    ''' <param name="sRuta">Ruta en el servidor del archivo que se va a insertar</param>
    ''' <param name="iEstadoInformatico">Código del estado en el que se encuentra el archivo</param>
    ''' <param name="iIdTipoArchivo">Identificador del tipo de archivo que permite clasificar los archivos por temas funcionales</param>
    ''' <param name="iIdEstatusVerificado">Identificador de la tabla estatus que permite controlar el flujo de verificación de un archivo. 
    ''' La tabla tendrá los siguientes datos:</br>
    ''' <table>
    ''' <thead>
    ''' <tr style="background-color: rgb(228, 228, 228);">
    ''' <th>Identificador</th>
    ''' <th>Descripción</th>
    ''' </tr>
    ''' </thead>
    ''' <tbody>
    ''' <tr>
    ''' <td align="center">1</td>
    ''' <td align="justify">Pendiente de verificar</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">2</td>
    ''' <td align="justify">Pendiente de revisión</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">3</td>
    ''' <td align="justify">Devuelto</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">4</td>
    ''' <td align="justify">Verificado</td>
    ''' </tr>
    ''' <tr>
    ''' <td align="center">5</td>
    ''' <td align="justify">Aceptado</td>
    ''' </tr>
    ''' </tbody>
    ''' </table>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></param>
    '''<returns>Entero con el identificador interno asignado al archivo una vez insertado</returns>
    Public Function InsertarArchivo(ByVal dbTrans As System.Data.IDbTransaction, _
                                        ByVal iIdEstructura As Integer, ByVal sRuta As String, _
                                        ByVal iEstadoInformatico As Integer, ByVal iIdTipoArchivo As Number, ByVal iIdEstatusVerificado As Number, _
                                        ByVal iIdEntradaArchivo As Number, ByVal iIdFormato As Generic.ServiceComponents.Number, ByVal sUsuarioValidacion As String, ByVal oFechaValidacion As Object, _
                                        ByVal iIdElementoFirmado As Number, ByVal oAuditValues() As Object) As Integer

        Dim iIdArchivo As Integer
        Dim dbCmdInsArchivo As System.Data.IDbCommand
        Dim dbCmdInsEstrDocumentalArchivos As System.Data.IDbCommand
        Dim dbCmdInsHistoricoEnvios As System.Data.IDbCommand
        Try
            ' The id comes from the Archivos sequence. The inserts run in the caller's transaction
            ' and are neither committed nor rolled back here.
            iIdArchivo = Database("DBCentral").Sequences.GetNextSequence("Archivos")
            dbCmdInsArchivo = ConsultasEstructuras.dbCmdInsertArchivo(iIdArchivo, sRuta, iEstadoInformatico, iIdTipoArchivo, iIdEstatusVerificado, iIdEntradaArchivo, iIdFormato, sUsuarioValidacion, oFechaValidacion, iIdElementoFirmado, oAuditValues)
            dbCmdInsArchivo.Transaction = dbTrans
            dbCmdInsEstrDocumentalArchivos = ConsultasEstructuras.dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdArchivo, oAuditValues)
            dbCmdInsEstrDocumentalArchivos.Transaction = dbTrans
            dbCmdInsHistoricoEnvios = ConsultasEstructuras.dbCmdInsertHistoricoEnvios(iIdArchivo, oAuditValues)
            dbCmdInsHistoricoEnvios.Transaction = dbTrans
            ' The archive row goes in before the link row and the history row that use its id.
            Database("DBCentral").ExecuteQuery(dbCmdInsArchivo)
            Database("DBCentral").ExecuteQuery(dbCmdInsEstrDocumentalArchivos)
            'Primera Fase del papel electrónico.
            Database("DBCentral").ExecuteQuery(dbCmdInsHistoricoEnvios)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return iIdArchivo
    End Function


    '''<summary>
    '''Función que permite insertar una copia de un archivo en el componente documental
    '''</summary>
    '''<param name="dbTrans">Transacción en la que se realiza la inserción</param>
    '''<param name="iIdEstructura">Identificador de la estructura documental en la que se va a insertar la 
    ''' copia del archivo</param>
    ''' <param name="oAuditValues">Array con los valores de las columnas de auditoría</param>
    '''<returns>Entero con el identificador interno asignado al archivo una vez insertado</returns>
    '''<remarks>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></remarks>
    Public Function InsertarArchivo(ByVal dbTrans As System.Data.IDbTransaction, _
                                    ByVal iIdEstructura As Integer, _
                                    ByVal iIdArchivoAntiguo As Integer, _
                                    ByVal oAuditValues() As Object) As Integer

        Dim iIdArchivo As Integer
        Dim dbCmdInsUpdHistoricoEnvios As System.Data.IDbCommand
        Try


            ' The new archive must exist before the history update. That update relates the new
            ' archive id to iIdArchivoAntiguo.
            iIdArchivo = InsertarArchivo(dbTrans, iIdEstructura, oAuditValues)
            ' The update runs in the caller's transaction, so a later rollback also undoes the new
            ' archive row.
            dbCmdInsUpdHistoricoEnvios = ConsultasEstructuras.dbCmdUpdateArchivoOriginalHistoricoEnvios(iIdArchivo, iIdArchivoAntiguo)
            dbCmdInsUpdHistoricoEnvios.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmdInsUpdHistoricoEnvios)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


        Return iIdArchivo
    End Function

    ''' <summary>
    ''' Función que permite relacionar una estructura temporal con una fase, 
    ''' con el objetivo de crear una carpeta carpeta
    ''' </summary>
    ''' <param name="dbTrans">Transacción en la que se realiza la modificación</param>
    ''' <param name="iIdFase">Identificador interno de la fase que se asocia a la estructura documental</param>
    ''' <param name="iIdEstructura">Identificador de la estructura documental a la que se quiere relacionar una fase</param>
    ''' <param name="oAuditValues">Array con los valores de las columnas de auditoría</param>
    ''' <remarks>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></remarks>
    Public Function InsertarCarpetaFaseTemporalEstructuraDocumental(ByVal dbTrans As System.Data.IDbTransaction, _
                                                                    ByVal iIdFase As Integer, _
                                                                    ByVal iIdEstructura As Integer, _
                                                                    ByVal oAuditValues() As Object) As Integer
        Dim dbCmdInsTpFasesEstructura As System.Data.IDbCommand
        Try

            ' Only the link row is inserted here. The phase with iIdFase must already exist, for
            ' example one created by InsertarCarpetaFaseTemporal in the same transaction.
            dbCmdInsTpFasesEstructura = ConsultasEstructuras.dbCmdInsertTpFasesEstructuraDocumental(iIdEstructura, iIdFase, oAuditValues)
            dbCmdInsTpFasesEstructura.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmdInsTpFasesEstructura)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Función que inserta una carpeta interna en la tabla trabjos profesionales de fases
    ''' </summary>
    ''' <param name="dbTrans">Transacción en la que se realiza la inserción</param>
    ''' <param name="sDescripcion">Descripción de la carpeta que se va a insertar</param>
    ''' <param name="sOrdinal">Orden que va a ocupar la carpeta dentro de su ubicación</param>
    ''' <param name="oAuditValues">Array con los valores de las columnas de auditoría</param>
    ''' <returns>Entero con el identificador de la carpeta que se acaba de insertar
    ''' en la tabla. 
    ''' </returns>
    ''' <remarks>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></remarks>
    Public Function InsertarCarpetaFaseTemporal(ByVal dbTrans As System.Data.IDbTransaction, _
                                        ByVal sDescripcion As String, _
                                        ByVal sordinal As String, _
                                        ByVal oAuditValues() As Object) As Integer
        Try
            Dim iIdFase As Integer
            Dim dbCmdInsTpFases As System.Data.IDbCommand
            ' The phase id comes from its own sequence. It is returned so the caller can link the
            ' phase to a structure within the same transaction.
            iIdFase = Database("DBCentral").Sequences.GetNextSequence("Trabajos_Profesionales_Fases_Estructura_Documental")
            dbCmdInsTpFases = ConsultasEstructuras.dbCmdInsertTpFases(iIdFase, sDescripcion, sordinal, oAuditValues)
            ' Nothing is committed here. The phase row only persists if the caller commits
            ' dbTrans.
            dbCmdInsTpFases.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmdInsTpFases)

            Return iIdFase
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    '''<summary>
    '''Función que permite obtener el identificador de archivo a partir de un identificador de estructura documental.
    '''</summary>
    '''<param name="iIdEstructura">Identificador de la estructura documental de la que se quiere recuperar el identificador de archivo</param>
    '''<returns>Entero con el identificador del archivo</returns>
    Private Function ObtenerIdArchivo(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer) As Integer
        Dim iIdArchivo As Integer
        Dim dbCmdSelArchivo As System.Data.IDbCommand
        Try

            ' The query runs inside dbTrans, so an archive inserted earlier in the same
            ' transaction can be found.
            dbCmdSelArchivo = ConsultasEstructuras.dbCmdSelectIdArchivo(iIdEstructura)
            dbCmdSelArchivo.Transaction = dbTrans
            ' The scalar returned by the query is converted with CInt, so a non-numeric result
            ' throws and is logged below.
            iIdArchivo = CInt(Database("DBCentral").GetScalarFromQuery(dbCmdSelArchivo))
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return iIdArchivo
    End Function

    '''<summary>
    '''Función que busca el archivo de una estructura documental en la tabla de archivos.
    '''Llama a la funcion sobrecargada con un parámetro menos.
    ''' </summary>
    '''<param name="iIdEstructura">Identificador de la estructura documental de la que se desea recuperar el
    ''' archivo</param>
    Private Function BuscarArchivoDeEstructura(ByVal iIdEstructura As Integer) As Object
        Try
            Return BuscarArchivoDeEstructura(iIdEstructura, Nothing)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    '''<summary>
    '''Función que busca el archivo de una estructura documental en la tabla de archivos
    '''</summary>
    '''<param name="iIdEstructura">Identificador de la estructura documental de la que se desea recuperar el
    ''' archivo</param>
    Private Function BuscarArchivoDeEstructura(ByVal iIdEstructura As Integer, ByVal dbtrans As System.Data.IDbTransaction) As Object
        Dim iIdArchivo As Integer
        Dim dbCmdSelSimpleArchivo As System.Data.IDbCommand
        Try
            dbCmdSelSimpleArchivo = ConsultasEstructuras.dbCmdSelectArchivoActualDeEstructura(iIdEstructura)
            ' The transaction is attached only when one is given. Without it the query runs on its
            ' own and cannot see rows that another open transaction has not committed yet.
            If Not dbtrans Is Nothing Then
                dbCmdSelSimpleArchivo.Transaction = dbtrans
            End If
            iIdArchivo = CInt(Database("DBCentral").GetScalarFromQuery(dbCmdSelSimpleArchivo))
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        Return iIdArchivo
    End Function

    ''' <summary>
    ''' Subrutina que permite actualizar el estado informático del archivo dado de alta en el componente documental
    ''' </summary>
    ''' <param name="iIdEstructura">Identificador de la estructura documental que se va a modificar</param>
    ''' <param name="sRutaCompletaArchivo">Ruta en el servidor del archivo actualizado</param>
    ''' <param name="iEstadoInformatico">Código del estado en el que se encuentra el archivo</param>
    ''' <returns>Entero con el identificador del archivo actualizado</returns>
    Public Function ActualizarEstadoArchivo(ByVal iIdEstructura As Integer, _
                                        ByVal sRutaCompletaArchivo As String, _
                                        ByVal iEstadoInformatico As TiposEstadosInformaticos, ByVal iIdTipoArchivo As Integer) As Integer
        Try
            ' Passing Nothing as the transaction makes the lookup and the update run as separate
            ' statements with no shared transaction.
            Return ActualizarEstadoArchivo(Nothing, iIdEstructura, sRutaCompletaArchivo, iEstadoInformatico, iIdTipoArchivo)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Subrutina que permite actualizar el estado informático del archivo dado de alta en el componente documental
    ''' </summary>
    ''' <param name="dbTrans">Transacción en la que se realiza la modificación</param>
    ''' <param name="iIdEstructura">Identificador de la estructura documental que se va a modificar</param>
    ''' <param name="sRutaCompletaArchivo">Ruta en el servidor del archivo actualizado</param>
    ''' <param name="iEstadoInformatico">Código del estado en el que se encuentra el archivo</param>
    ''' <returns>Entero con el identificador del archivo actualizado</returns>
    Public Function ActualizarEstadoArchivo(ByVal dbTrans As System.Data.IDbTransaction, _
                                            ByVal iIdEstructura As Integer, _
                                            ByVal sRutaCompletaArchivo As String, _
                                            ByVal iEstadoInformatico As TiposEstadosInformaticos, _
                                            ByVal iIdTipoArchivo As Integer) As Integer
        Dim iIdArchivo As Integer
        Dim dbCmdUpdArchivo As System.Data.IDbCommand
        Try
            ' The current archive is resolved in the same transaction as the update, so both see
            ' the same state.
            iIdArchivo = CInt(BuscarArchivoDeEstructura(iIdEstructura, dbTrans))
            dbCmdUpdArchivo = ConsultasEstructuras.dbCmdUpdateArchivo(iIdArchivo, sRutaCompletaArchivo, iEstadoInformatico, iIdTipoArchivo)
            ' Without a transaction, the update runs on its own and takes effect independently of
            ' any caller's work.
            If dbTrans IsNot Nothing Then
                dbCmdUpdArchivo.Transaction = dbTrans
            End If
            Database("DBCentral").ExecuteQuery(dbCmdUpdArchivo)
            Return iIdArchivo
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Función que permite recuperar las plantillas de un documento en Word 
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador interno con el que se identifica a un proyectos dentro del sistema</param>
    ''' <param name="iIdDocumento">Identificador interno del documento</param>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Conjunto de datos con los nombres de las plantillas en base de datos y la ruta 
    ''' en el servidor donde se localizan.
    ''' <table>
    ''' <thead>
    ''' <tr style="background-color: rgb(228, 228, 228);">
    ''' <th>Nombre de la columna</th>
    ''' <th>Tipo</th>
    ''' <th>Descripción</th>
    ''' </tr>
    ''' </thead>
    ''' <tbody>
    ''' <tr>
    ''' <td>Nombre</td>
    ''' <td>String</td>
    ''' <td>Nombre de la plantilla de documento dada de alta en base de datos</td>
    ''' </tr>
    ''' <tr>
    ''' <td>Ruta</td>
    ''' <td>String</td>
    ''' <td>Ruta en el servidor donde se localiza la plantilla</td>
    ''' </tr>
    ''' </tbody>
    ''' </table>
    ''' </returns>
    ''' <remarks>Para la obtención de la plantilla solo tendremos en cuenta el idioma si el parámetro Plantilla_multidioma
    ''' de la tabla Tipos_Documentos vale S.</remarks>
    Public Function DamePlantillas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                   ByVal iIdIdioma As Integer) As System.Data.DataSet
        Dim iIdRelacion As Integer
        Dim iTipoTrabajo As Integer
        Dim iTipoDocumento As Integer
        Dim iTipologia As Integer
        Dim sCodigoTrabajo As String
        Dim dsPlantillas As System.Data.DataSet = Nothing
        Try

            ' The document type is resolved from the relation, the work type and the typology.
            ' When the work type is 1, the phase group code is also used.
            iIdRelacion = ObtenerIdRelacion(iIdExpediente, iIdDocumento)
            iTipoTrabajo = ObtenerTipoTrabajo(iIdExpediente, iIdDocumento)
            iTipologia = ObtenerTipologia(iIdExpediente)
            If iTipoTrabajo = 1 Then
                sCodigoTrabajo = ObtenerCodigoGrupoFases(iIdExpediente, iIdDocumento)
            Else
                ' For any work type other than 1, an empty code is passed.
                sCodigoTrabajo = ""
            End If

            iTipoDocumento = ObtenerTipoDocumento(iIdRelacion, iTipoTrabajo, iTipologia, sCodigoTrabajo)
            ' -1 means no document type was found by relation. The document title is then tried,
            ' and any result of 0 or less is treated as not found.
            If iTipoDocumento = -1 Then
                iTipoDocumento = DameIdTituloDocumento(Nothing, iIdExpediente, iIdDocumento)
                If iTipoDocumento <= 0 Then iTipoDocumento = -1
            End If
            ' When no type is found, Nothing is returned instead of an empty DataSet, so callers
            ' must check for Nothing. For example, -1 from ObtenerTipoDocumento followed by 0 from
            ' DameIdTituloDocumento ends as -1 and returns Nothing.
            If Not iTipoDocumento = -1 Then
                dsPlantillas = DamePlantillaSegunTipo(iTipoDocumento, iIdIdioma)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        Return dsPlantillas
    End Function

    ''' <summary>
    ''' Función que permite recuperar las plantillas de un documento según su identificador interno
    ''' </summary>
    ''' <param name="iIdTipoDocumento">Identificador interno del documento</param>
    ''' <param name="iIdIdioma">Identificador del idioma</param>
    ''' <returns>Conjunto de datos con los nombres de las plantillas en base de datos y la ruta 
    ''' en el servidor donde se localizan.
    ''' <table>
    ''' <thead>
    ''' <tr style="background-color: rgb(228, 228, 228);">
    ''' <th>Nombre de la columna</th>
    ''' <th>Tipo</th>
    ''' <th>Descripción</th>
    ''' </tr>
    ''' </thead>
    ''' <tbody>
    ''' <tr>
    ''' <td>Nombre</td>
    ''' <td>String</td>
    ''' <td>Nombre de la plantilla de documento dada de alta en base de datos</td>
    ''' </tr>
    ''' <tr>
    ''' <td>Ruta</td>
    ''' <td>String</td>
    ''' <td>Ruta en el servidor donde se localiza la plantilla</td>
    ''' </tr>
    ''' </tbody>
    ''' </table>
    ''' </returns>
    ''' <remarks>Para la obtención de la plantilla solo tendremos en cuenta el idioma si el parámetro Plantilla_multidioma
    ''' de la tabla Tipos_Documentos vale S.</remarks>
    Private Function DamePlantillaSegunTipo(ByVal iIdTipoDocumento As Integer, ByVal iIdIdioma As Integer) As System.Data.DataSet
        Dim dbCmdSelPlantillas As System.Data.IDbCommand
        Dim dsPlantillas As System.Data.DataSet
        Try

            ' On success the DataSet is never Nothing. Its "Plantillas" table may have no rows
            ' when no template matches the type and language.
            dsPlantillas = New System.Data.DataSet
            dbCmdSelPlantillas = ConsultasEstructuras.dbCmdSelectPlantillas(iIdTipoDocumento, iIdIdioma)
            Database("DBCentral").GetDataSetFromQuery(dbCmdSelPlantillas, dsPlantillas, "Plantillas")
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        Return dsPlantillas

    End Function

    '''<summary>
    '''Subrutina que permite dar de baja los elementos de un directorio y quitar la marca de documento principal.
    '''</summary>
    '''<param name="iIdEstructura">Identificador de un elemento perteneciente al directorio que contendrá los archivos</param>
    '''<remarks>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></remarks>
    Public Sub BorrarEstructura(ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object)
        Dim dbTrans As System.Data.IDbTransaction = Nothing
        Dim dbConn As System.Data.IDbConnection = Nothing
        Try
            Dim dtmFechaSistema As Date = Now
            dbTrans = Database("DBCentral").OpenTransaction
            dbConn = dbTrans.Connection


            ' The public overload always passes False, so a positive id is only marked as dropped
            ' and a zero or negative id is removed completely.
            BorrarEstructura(dbTrans, iIdEstructura, False, oAuditValues)

            ' The commit happens only after the whole drop succeeds. Any failure rolls back every
            ' step.
            dbTrans.Commit()
        Catch ex As Generic.Log.LogSavedException
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If dbTrans IsNot Nothing Then
                dbTrans.Rollback()
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            Database("DBCentral").CloseTransaction(dbTrans)
            Database("DBCentral").CloseConnection(dbConn)
        End Try
    End Sub

    '''<summary>
    '''Subrutina que permite dar de baja los elementos de un directorio y quitar la marca de documento principal
    '''</summary>
    '''<param name="dbTrans">Transacción en la que se realiza la eliminación</param>
    '''<param name="iIdEstructura">Identificador de un elemento perteneciente al directorio que contendrá los archivos</param>
    '''<remarks>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></remarks>
    Public Sub BorrarEstructura(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer, ByVal bForzarBorradoEstructurasImportadasNegativas As Boolean, ByVal oAuditValues() As Object)
        Dim dbCmdDelEstructura As System.Data.IDbCommand
        Dim dbCmdSelArchivoAct As System.Data.IDbCommand
        Dim dbCmdUpdVersion As System.Data.IDbCommand
        Dim dbCmdDelFirmas As System.Data.IDbCommand
        Dim iArchivoAct As Integer
        Dim dtmFechaSistema As Date
        Dim sSqlAuditColumns As String = ""
        Dim iNumeroBorrados As Byte
        Dim iIdElementoFirmado As Integer
        Dim oFirma As New Seguridad.FirmaDigital
        Try
            If Audit.IsAuditColumnsPresent Then
                ' The audit fragment is built only when audit columns exist. Otherwise an empty
                ' string is passed, and the drop update sets no audit columns.
                sSqlAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            'Si la estructura se importo de otra aplicación solo se hace una baja lógica de la misma
            If CDbl(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                ' iNumeroBorrados is only filled when the ActivarTraza setting equals 1. Otherwise
                ' it keeps its default of 0, so the full removal branch always deletes the
                ' physical file, history, archive and signature rows. A non-zero value here skips
                ' all of those and only removes the structure rows. CByte throws for a value above
                ' 255 or below 0, and that error is logged and rethrown as LogSavedException.
                iNumeroBorrados = CByte(Database("DBCentral").GetScalarFromQuery(ConsultasEstructuras.dbCmdSelectEsEstructuraImportada(iIdEstructura)))
            End If
            ' A positive id with the force flag off gets a logical drop: the structure and its
            ' history are marked with a date and the signature instance is closed, but no rows or
            ' files are removed. A zero or negative id, or any id with
            ' bForzarBorradoEstructurasImportadasNegativas set, takes the full removal branch. For
            ' example, id 57 with the flag False is only marked, id -12 is removed completely, and
            ' id 57 with the flag True is also removed completely.
            If iIdEstructura > 0 And Not bForzarBorradoEstructurasImportadasNegativas Then ' Baja lógica de estructuras diferidas. No posee archivo físico
                dtmFechaSistema = Now
                ' The same dtmFechaSistema value is used for the structure drop and the history
                ' drop, so both rows carry an identical timestamp.
                dbCmdDelEstructura = ConsultasEstructuras.dbCmdUpdateBajaEstructura(iIdEstructura, dtmFechaSistema, sSqlAuditColumns)
                dbCmdDelEstructura.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDelEstructura)

                ' The current archive is read inside the same transaction that has just marked the
                ' structure as dropped, so the lookup sees that change.
                dbCmdSelArchivoAct = ConsultasEstructuras.dbCmdSelectArchivoActualDeEstructura(iIdEstructura)
                dbCmdSelArchivoAct.Transaction = dbTrans
                iArchivoAct = CInt(Database("DBCentral").GetScalarFromQuery(dbCmdSelArchivoAct))
                dbCmdUpdVersion = ConsultasEstructuras.dbCmdUpdateBajaArchivosHistorico(iArchivoAct, dtmFechaSistema)
                dbCmdUpdVersion.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdUpdVersion)

                ' The signed element of the current archive is read so that its signature instance
                ' can be closed. The archive itself stays in place.
                dbCmdDelFirmas = Seguridad.Consultas.dbCmdSelectIdElementoFirmado(iArchivoAct)
                dbCmdDelFirmas.Transaction = dbTrans
                iIdElementoFirmado = CInt(Database("DBCentral").GetScalarFromQuery(dbCmdDelFirmas))
                oFirma.ActualizarFechaFinalInstanciaFirma(iIdElementoFirmado, -1, Date.MinValue, oAuditValues)
            Else  'Baja completa de estructuras (estructuras de no posean plantilla ni archivo asociado. Ni estructuras negativas generadas automáticamente en homologación de la Web)
                If iNumeroBorrados = 0 Then
                    ' The physical file is removed before any rows are deleted, and its archive id
                    ' drives the later deletions. When the structure is marked as imported,
                    ' iArchivoAct stays 0, so the check below skips the history, archive and
                    ' signature deletions.
                    iArchivoAct = BorrarArchivoFisicoDeEstructura(dbTrans, iIdEstructura, False)
                End If
                ' The links between the structure and its files are deleted before the structure
                ' row, so that row no longer has link rows referring to it when it is deleted.
                dbCmdDelEstructura = ConsultasEstructuras.dbCmdDeleteEstructuraDocumentalArchivos(iIdEstructura)
                dbCmdDelEstructura.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDelEstructura)

                dbCmdDelEstructura = ConsultasEstructuras.dbCmdDeleteEstructuraDocumental(iIdEstructura)
                dbCmdDelEstructura.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDelEstructura)

                ' Both conditions must hold. An archive id of 0 means the structure had no archive
                ' to clean up.
                If iArchivoAct <> 0 And iNumeroBorrados = 0 Then
                    ' The signed element is looked up by archive id, so it must be read before the
                    ' archive row is deleted further down.
                    dbCmdDelFirmas = Seguridad.Consultas.dbCmdSelectIdElementoFirmado(iArchivoAct)
                    dbCmdDelFirmas.Transaction = dbTrans
                    iIdElementoFirmado = CInt(Database("DBCentral").GetScalarFromQuery(dbCmdDelFirmas))

                    ' Submission history rows for the archive are removed before the archive row
                    ' itself.
                    dbCmdUpdVersion = ConsultasEstructuras.dbCmdDeleteArchivosHistoricoEnvios(iArchivoAct)
                    dbCmdUpdVersion.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmdUpdVersion)

                    dbCmdUpdVersion = ConsultasEstructuras.dbCmdDeleteArchivos(iArchivoAct)
                    dbCmdUpdVersion.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmdUpdVersion)

                    ' A value of 0 means the archive was never signed, so there are no signature
                    ' rows to remove. When it is signed, both kinds of signature instance are
                    ' deleted before the signed element they belong to.
                    If iIdElementoFirmado <> 0 Then
                        dbCmdDelFirmas = Seguridad.Consultas.dbCmdDeleteInstanciasFirmas(iIdElementoFirmado)
                        dbCmdDelFirmas.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmdDelFirmas)

                        dbCmdDelFirmas = Seguridad.Consultas.dbCmdDeleteInstanciasNuevasFirmas(iIdElementoFirmado)
                        dbCmdDelFirmas.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmdDelFirmas)

                        dbCmdDelFirmas = Seguridad.Consultas.dbCmdDeleteElementosFirmados(iIdElementoFirmado)
                        dbCmdDelFirmas.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmdDelFirmas)
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    '''<summary>
    '''Subrutina que permite dar de baja los elementos de un directorio y quitar la marca de documento principal
    '''</summary>
    '''<param name="dbTrans">Transacción en la que se realiza la eliminación</param>
    '''<param name="iIdEstructura">Identificador de un elemento perteneciente al directorio que contendrá los archivos</param>
    '''<remarks>
    ''' <b>Se validarán las columnas de auditoría que se envíen de acuerdo con el tipo de base de datos en la que se utilicen
    ''' y según si esta implantado o no. 
    ''' Dichas columnas serán: Fecha_creacion (Date, No nulo), Usuario_creacion (Ilimitada),
    ''' Fecha_modificacion (Date, Nulo), Usuario_modificacion (Ilimitada)</b></remarks>
    Public Sub WebCeBorrarEstructura(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer, ByVal oAuditValues() As Object)
        Dim dbCmdDelEstructura As System.Data.IDbCommand
        Dim dbCmdSelArchivoAct As System.Data.IDbCommand
        Dim dbCmdUpdVersion As System.Data.IDbCommand
        Dim dbCmdDelFirmas As System.Data.IDbCommand
        Dim iArchivoAct As Integer
        Dim dtmFechaSistema As Date
        Dim sSqlAuditColumns As String = ""
        Dim iNumeroBorrados As Byte
        Dim iIdElementoFirmado As Integer
        Dim oFirma As New Seguridad.FirmaDigital
        Try
            If Audit.IsAuditColumnsPresent Then
                sSqlAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            Dim iEstructuraOriginal As Integer
            ' A value greater than 0 in id_estructura_original marks a mirror structure.
            iEstructuraOriginal = CInt(DameValorCampoEnEstructuraDocumental(dbTrans, iIdEstructura, "id_estructura_original"))
            If iEstructuraOriginal > 0 Then 'Si es una estructura espejo, hay que modificar la estructura original. En estos casos, solo hay que modificar la original. La espejo se actualizará por una tarea programada (job)
                dtmFechaSistema = Now
                dbCmdDelEstructura = ConsultasEstructuras.dbCmdUpdateBajaEstructura(iIdEstructura, dtmFechaSistema, sSqlAuditColumns)
                dbCmdDelEstructura.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDelEstructura)

                dbCmdSelArchivoAct = ConsultasEstructuras.dbCmdSelectArchivoActualDeEstructura(iIdEstructura)
                dbCmdSelArchivoAct.Transaction = dbTrans
                iArchivoAct = CInt(Database("DBCentral").GetScalarFromQuery(dbCmdSelArchivoAct))
                dbCmdUpdVersion = ConsultasEstructuras.dbCmdUpdateBajaArchivosHistorico(iArchivoAct, dtmFechaSistema)
                dbCmdUpdVersion.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdUpdVersion)

                dbCmdDelFirmas = Seguridad.Consultas.dbCmdSelectIdElementoFirmado(iArchivoAct)
                dbCmdDelFirmas.Transaction = dbTrans
                iIdElementoFirmado = CInt(Database("DBCentral").GetScalarFromQuery(dbCmdDelFirmas))
                oFirma.ActualizarFechaFinalInstanciaFirma(iIdElementoFirmado, -1, Date.MinValue, oAuditValues)
                ' In the mirror branch, the physical file is removed only after the logical drop
                ' and the signature closing. The flag passed here is False, while the other branch
                ' passes True.
                iArchivoAct = BorrarArchivoFisicoDeEstructura(dbTrans, iIdEstructura, False)
            Else  'Si es un directorio original o una estructura formada desde el cliente
                ' For an original structure, the physical file is removed first. The archive id it
                ' returns drives the row deletions that follow.
                iArchivoAct = BorrarArchivoFisicoDeEstructura(dbTrans, iIdEstructura, True)

                dbCmdDelEstructura = ConsultasEstructuras.dbCmdDeleteEstructuraDocumentalArchivos(iIdEstructura)
                dbCmdDelEstructura.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDelEstructura)

                dbCmdDelEstructura = ConsultasEstructuras.dbCmdDeleteEstructuraDocumental(iIdEstructura)
                dbCmdDelEstructura.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdDelEstructura)

                ' iNumeroBorrados is never assigned in this method, so it keeps its default of 0
                ' and only iArchivoAct decides whether the archive, history and signature rows are
                ' deleted.
                If iArchivoAct <> 0 And iNumeroBorrados = 0 Then
                    ' The signed element is read by archive id before the archive row is deleted,
                    ' because that lookup needs the row to still exist.
                    dbCmdDelFirmas = Seguridad.Consultas.dbCmdSelectIdElementoFirmado(iArchivoAct)
                    dbCmdDelFirmas.Transaction = dbTrans
                    iIdElementoFirmado = CInt(Database("DBCentral").GetScalarFromQuery(dbCmdDelFirmas))

                    dbCmdUpdVersion = ConsultasEstructuras.dbCmdDeleteArchivosHistoricoEnvios(iArchivoAct)
                    dbCmdUpdVersion.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmdUpdVersion)

                    dbCmdUpdVersion = ConsultasEstructuras.dbCmdDeleteArchivos(iArchivoAct)
                    dbCmdUpdVersion.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmdUpdVersion)

                    ' A signed element id of 0 means there are no signatures. Otherwise the
                    ' instances are removed first and the signed element last.
                    If iIdElementoFirmado <> 0 Then
                        dbCmdDelFirmas = Seguridad.Consultas.dbCmdDeleteInstanciasFirmas(iIdElementoFirmado)
                        dbCmdDelFirmas.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmdDelFirmas)

                        dbCmdDelFirmas = Seguridad.Consultas.dbCmdDeleteInstanciasNuevasFirmas(iIdElementoFirmado)
                        dbCmdDelFirmas.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmdDelFirmas)

                        dbCmdDelFirmas = Seguridad.Consultas.dbCmdDeleteElementosFirmados(iIdElementoFirmado)
                        dbCmdDelFirmas.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmdDelFirmas)
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

End Class
