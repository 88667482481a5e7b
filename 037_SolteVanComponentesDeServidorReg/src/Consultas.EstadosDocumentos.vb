Imports SolteVan.ComponentesDeServidor
Imports Generic.Web
Imports Generic.Web.Requests
Imports Generic.Log
Imports Generic.Log.Server
Imports System.Data
Imports Generic
Imports Generic.Databases

Partial Public Module Consultas

#Region " Consultas privadas al subsistema de Registro "

    ''' <summary>
    ''' Generación de comandos para seleccionar el estado de un documento.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente que contiene el documento.</param>
    ''' <param name="iIdDocumento">Identificador del documento.</param>
    ''' <param name="aEstados">Array con la relación de identificadores de los estados que se desea consultar su
    ''' existencia en el sistema para el documento sobre el que se aplica.</param>
    ''' <returns>IDbCommand. Capa de datos de comandos base genérica.</returns>
    ''' <remarks>La consulta realizada devuelve la cantidad de estados existentes en el aray de 
    ''' estados pasado por parámetro que se cumplen en el expediente y Documentos indicados por parámetro</remarks>
    Friend Function dbCmdSelectEstadosDocumentos(ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal aEstados() As Constantes.EstadosDocumento, _
                                                 ByVal bChequearEstadosHijos As Boolean) As IDbCommand
        Try
            ' The provider is read from the "DBCentral" connection on every call. Any provider
            ' other than SQL Server goes to the OLE DB builder.
            If (Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer) Then
                Return dbCmdSelectEstadosDocumentosSQLServer(iIdExpediente, iIdDocumento, aEstados, bChequearEstadosHijos)
            End If

            Return dbCmdSelectEstadosDocumentosOleDb(iIdExpediente, iIdDocumento, aEstados, bChequearEstadosHijos)

        Catch excepcion As Exception
            ' The original exception is kept only in the log file. Callers receive a new
            ' LogSavedException, which signals that logging has already happened.
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' OLE DB builder for one document, identified by expediente and documento. With bDevolverDatos
    ''' False it returns a single NUMERO count of matching open state types. With True it returns
    ''' the distinct ESTADOS_DOCUMENTOS rows themselves.
    ''' </summary>
    Private Function dbCmdSelectEstadosDocumentosOleDb(ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal aEstados() As Constantes.EstadosDocumento, _
                                                 ByVal bChequearEstadosHijos As Boolean, _
                                                 ByVal bDevolverDatos As Boolean) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(550)
            Dim iEstado As Integer

            If Not bDevolverDatos Then
                ' Count mode wraps a DISTINCT subquery and counts its rows. This gives the same
                ' number as the COUNT(DISTINCT ...) used by the SQL Server builders. The
                ' parenthesis opened here is closed only when bDevolverDatos is False, so the two
                ' checks must stay in step.
                oSB.Append("SELECT COUNT(*) AS NUMERO FROM (")
                oSB.Append(" SELECT DISTINCT (ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO) FROM ")
            Else
                ' Only the state table's columns are returned. DISTINCT removes repeats produced
                ' by the joins.
                oSB.Append(" SELECT DISTINCT ESTADOS_DOCUMENTOS.* FROM ")
            End If

            oSB.Append("(ESTADOS_DOCUMENTOS INNER JOIN ")
            oSB.Append("DOCUMENTOS ON ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow) ")
            oSB.Append("INNER JOIN TIPOS_ESTADOS_DOCUMENTO ON ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO = ")
            oSB.Append("TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO ")
            oSB.Append("WHERE ")

            oSB.Append(" ( DOCUMENTOS.ID_EXPEDIENTE = " & CStr(iIdExpediente) & ")")

            oSB.Append(" AND ( DOCUMENTOS.ID_DOCUMENTO = " & CStr(iIdDocumento) & ")")

            oSB.Append(" AND ( ESTADOS_DOCUMENTOS.FECHA_FINAL IS NULL ) ")

            oSB.Append(" AND ( ")
            ' Each requested state adds one OR term. For {3, 5} without child mode the filter is
            ' "( ... = 3 ) OR ( ... = 5 )". CStr on an enum writes its numeric value, not the
            ' member name.
            For iEstado = 0 To aEstados.Length - 1
                ' The separator goes only before the second and later terms, so the list never
                ' starts with OR.
                If iEstado > 0 Then oSB.Append(" OR ")

                ' Child mode matches a state type whose direct parent is the requested id, or the
                ' requested id itself. Only ID_ESTADO_DOCUMENTO_PADRE is tested, so a grandchild
                ' of the requested state never matches.
                If bChequearEstadosHijos Then
                    oSB.Append("( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO_PADRE = " & _
                       CStr(aEstados(iEstado)) & "  ")
                    oSB.Append("OR TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & _
                       CStr(aEstados(iEstado)) & " ) ")

                Else
                    oSB.Append(" ( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & _
                    CStr(aEstados(iEstado)) & " ) ")

                End If
            Next
            ' Closes the group opened by " AND ( ". The OR list must stay inside one pair of
            ' parentheses because AND binds tighter than OR. Without them, every item after the
            ' first would escape the document and FECHA_FINAL filters.
            oSB.Append(" )  ")

            ' Must use the same condition as the opening "FROM (" above. Otherwise the statement
            ' ends with an unbalanced parenthesis.
            If Not bDevolverDatos Then
                oSB.Append(" )  ") 'la consulta se encapsula para que cuente los registros obtenidos a traves del group-by
            End If
            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Generación de comandos para seleccionar el estado de un Expediente.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto workflow Id_objeto_Unico_Workflow en la que se busca los estados. </param>
    ''' <param name="aEstados">Array con la relación de identificadores de los estados que se desea consultar su
    ''' existencia en el sistema para el Expediente sobre el que se aplica.</param>
    ''' <returns>IDbCommand. Capa de datos de comandos base genérica.</returns>
    ''' <remarks>Devuelve el número de estados asociados a los documentos de un determinado Expediente. 
    ''' En la consulta se busca que el id_objeto_unico_workflow coincida con el parámetro del Expediente o sus documentos
    ''' y en el array de estados pasados por parámetro y con fecha de finalización de estado a Null.
    ''' <hr/>
    ''' <para>Posibilidad de chequear estados a través de los padres</para>
    ''' <para>Si chequearEstadosHijos a True.. si el estado padre al que se refiere el aEstado existe o el estado, 
    ''' devolverá el número de registros sin finalizar. </para>
    '''</remarks>
    Public Function dbCmdSelectEstadosDocumentos(ByVal iIdObjetoWorkflow As Integer, _
                                                 ByVal aEstados() As Constantes.EstadosDocumento) As IDbCommand
        ' Shortcut for the overload below, with child states not checked.
        Try
            If (Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer) Then
                Return dbCmdSelectEstadosDocumentosSQLServer(iIdObjetoWorkflow, aEstados, False)
            End If

            Return dbCmdSelectEstadosDocumentosOleDb(iIdObjetoWorkflow, aEstados, False)

        Catch excepcion As Exception
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Generación de comandos para seleccionar el estado de un Expediente.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto workflow Id_objeto_Unico_Workflow en la que se busca los estados. </param>
    ''' <param name="aEstados">Array con la relación de identificadores de los estados que se desea consultar su
    ''' existencia en el sistema para el Expediente sobre el que se aplica.</param>
    ''' <param name="bChequearEstadosHijos">Si es cierto la consulta devuelve el número de estados satisfechos de sus hijos.</param>
    ''' <returns>IDbCommand. Capa de datos de comandos base genérica.</returns>
    ''' <remarks>Devuelve el número de estados asociados a los documentos de un determinado Expediente. 
    ''' En la consulta se busca que el id_objeto_unico_workflow coincida con el parámetro del Expediente o sus documentos
    ''' y en el array de estados pasados por parámetro y con fecha de finalización de estado a Null.
    ''' <hr/>
    ''' <para>Posibilidad de chequear estados a través de los padres</para>
    ''' <para>Si chequearEstadosHijos a True.. si el estado padre al que se refiere el aEstado existe o el estado, 
    ''' devolverá el número de registros sin finalizar. </para>
    '''</remarks>
    Public Function dbCmdSelectEstadosDocumentos(ByVal iIdObjetoWorkflow As Integer, _
                                                 ByVal aEstados() As Constantes.EstadosDocumento, _
                                                 ByVal bChequearEstadosHijos As Boolean) As IDbCommand
        ' Same routing as the document overloads. Both builders take the workflow object id
        ' instead of expediente and documento.
        Try
            If (Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer) Then
                Return dbCmdSelectEstadosDocumentosSQLServer(iIdObjetoWorkflow, aEstados, bChequearEstadosHijos)
            End If

            Return dbCmdSelectEstadosDocumentosOleDb(iIdObjetoWorkflow, aEstados, bChequearEstadosHijos)

        Catch excepcion As Exception
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Generación de comandos para seleccionar el estado de un documento.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente que contiene el documento.</param>
    ''' <param name="iIdDocumento">Identificador del documento.</param>
    ''' <param name="aEstados">Array con la relación de identificadores de los estados que se desea consultar su
    ''' existencia en el sistema para el documento sobre el que se aplica.</param>
    ''' <param name="bChequearEstadosHijos">Si es cierto la consulta devuelve el número de estados satisfechos de sus hijos.</param>
    ''' <param name="bDevolverDatos">Si es cierto se devuelve los registros encontrados </param>
    ''' <returns>IDbCommand. Capa de datos de comandos base genérica.</returns>
    ''' <remarks>La consulta realizada devuelve los registros encontrados de los estados existentes 
    ''' En el array de estados pasado por parámetro para el parametro del Expediente o documento</remarks>
    Friend Function dbCmdSelectEstadosDocumentos(ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal aEstados() As Constantes.EstadosDocumento, _
                                                 ByVal bChequearEstadosHijos As Boolean, _
                                                 ByVal bDevolverDatos As Boolean) As IDbCommand
        Try
            If (Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer) Then
                Return dbCmdSelectEstadosDocumentosSQLServer(iIdExpediente, iIdDocumento, aEstados, bChequearEstadosHijos, bDevolverDatos)
            End If

            Return dbCmdSelectEstadosDocumentosOleDb(iIdExpediente, iIdDocumento, aEstados, bChequearEstadosHijos, bDevolverDatos)

        Catch excepcion As Exception
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Generación de comandos para seleccionar el estado de un Expediente.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto workflow Id_objeto_Unico_Workflow en la que se busca los estados. </param>
    ''' <param name="aEstados">Array con la relación de identificadores de los estados que se desea consultar su
    ''' existencia en el sistema para el documento sobre el que se aplica.</param>
    ''' <param name="bChequearEstadosHijos">Si es cierto la consulta devuelve el número de estados satisfechos de sus hijos.</param>
    ''' <returns>IDbCommand. Capa de datos de comandos base genérica.</returns>
    ''' <remarks>Devuelve el número de estados asociados a los documentos de un determinado Expediente. 
    ''' En La consulta se busca que el id_objeto_unico_workflow coincida con el parámetro del Expediente o sus documentos
    ''' y en el array de estados pasados por parámetro y con fecha de finalización de estado a Null.
    ''' <hr/>
    ''' <para>Posibilidad de chequear estados a través de los padres</para>
    ''' <para>Si chequearEstadosHijos a True.. si el estado padre al que se refiere el aEstado existe o el estado, 
    ''' devolverá el número de registros sin finalizar. </para>
    '''</remarks>
    Private Function dbCmdSelectEstadosDocumentosSQLServer(ByVal iIdObjetoWorkflow As Integer, _
                                           ByVal aEstados() As Constantes.EstadosDocumento, _
                                           ByVal bChequearEstadosHijos As Boolean) As IDbCommand
        ' SQL Server builder for the workflow-object form. It returns one row with NUMERO, the
        ' number of distinct requested state types that are open for the object.
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(550)
            Dim iEstado As Integer

            ' Counts distinct open state ids, not rows. A state open twice counts once. In child
            ' mode a child state counts on its own: request {3} with open states 3 and a child 7
            ' gives 2. So the count can exceed the length of aEstados.
            oSB.Append("SELECT COUNT ( DISTINCT ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO ) AS NUMERO FROM ")
            oSB.Append("ESTADOS_DOCUMENTOS INNER JOIN ")
            oSB.Append("DOCUMENTOS ON ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow ")
            oSB.Append("INNER JOIN TIPOS_ESTADOS_DOCUMENTO ON ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO = ")
            oSB.Append("TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO ")
            oSB.Append("WHERE ")

            ' The join is on this same column, so this restricts the states to those of the given
            ' workflow object.
            oSB.Append(" ( DOCUMENTOS.ID_OBJETO_UNICO_WORKFLOW = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow) & ")")

            ' Only states without an end date, that is, still open, are counted.
            oSB.Append(" AND ( ESTADOS_DOCUMENTOS.FECHA_FINAL IS NULL ) ")

            oSB.Append(" AND (")
            For iEstado = 0 To aEstados.Length - 1
                If iEstado > 0 Then oSB.Append(" OR ")

                If bChequearEstadosHijos Then
                    oSB.Append("( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO_PADRE = " & _
                       CStr(aEstados(iEstado)) & "  ")
                    oSB.Append("OR TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & _
                       CStr(aEstados(iEstado)) & " ) ")

                Else
                    oSB.Append(" ( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & _
                    CStr(aEstados(iEstado)) & " ) ")

                End If
            Next

            oSB.Append(" )")


            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Generación de comandos para seleccionar el estado de un Expediente.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto workflow Id_objeto_Unico_Workflow en la que se busca los estados. </param>
    ''' <param name="aEstados">Array con la relación de identificadores de los estados que se desea consultar su
    ''' existencia en el sistema para el documento sobre el que se aplica.</param>
    ''' <param name="bChequearEstadosHijos">Si es cierto la consulta devuelve el número de estados satisfechos de sus hijos.</param>
    ''' <returns>IDbCommand. Capa de datos de comandos base genérica.</returns>
    ''' <remarks>Devuelve el número de estados asociados a los documentos de un determinado Expediente. 
    ''' En La consulta se busca que el id_objeto_unico_workflow coincida con el parámetro del Expediente o sus documentos
    ''' y en el array de estados pasados por parámetro y con fecha de finalización de estado a Null.
    ''' <hr/>
    ''' <para>Posibilidad de chequear estados a través de los padres</para>
    ''' <para>Si chequearEstadosHijos a True.. si el estado padre al que se refiere el aEstado existe o el estado, 
    ''' devolverá el número de registros sin finalizar. </para>
    '''</remarks>
    Private Function dbCmdSelectEstadosDocumentosOleDb(ByVal iIdObjetoWorkflow As Integer, _
                                           ByVal aEstados() As Constantes.EstadosDocumento, _
                                           ByVal bChequearEstadosHijos As Boolean) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(550)
            Dim iEstado As Integer

            ' Same statement as the SQL Server builder, with counting done over a DISTINCT
            ' subquery. Both providers therefore return the same single NUMERO value.
            oSB.Append("SELECT COUNT(*) AS NUMERO FROM (")
            oSB.Append(" SELECT DISTINCT (ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO) FROM ")

            ' The first join is parenthesized so that the two INNER JOINs nest explicitly.
            oSB.Append("(ESTADOS_DOCUMENTOS INNER JOIN ")
            oSB.Append("DOCUMENTOS ON ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow) ")
            oSB.Append("INNER JOIN TIPOS_ESTADOS_DOCUMENTO ON ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO = ")
            oSB.Append("TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO ")
            oSB.Append("WHERE ")

            oSB.Append(" ( DOCUMENTOS.ID_OBJETO_UNICO_WORKFLOW = " & CStr(iIdObjetoWorkflow) & ")")

            oSB.Append(" AND ( ESTADOS_DOCUMENTOS.FECHA_FINAL IS NULL ) ")

            oSB.Append(" AND ( ")
            For iEstado = 0 To aEstados.Length - 1
                If iEstado > 0 Then oSB.Append(" OR ")

                If bChequearEstadosHijos Then
                    oSB.Append("( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO_PADRE = " & _
                       CStr(aEstados(iEstado)) & "  ")
                    oSB.Append("OR TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & _
                       CStr(aEstados(iEstado)) & " ) ")

                Else
                    oSB.Append(" ( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & _
                    CStr(aEstados(iEstado)) & " ) ")

                End If
            Next

            ' Closes both the OR group and the subquery opened by "FROM (".
            oSB.Append(" ) ) ")   'la consulta se encapsula para que cuente los registros obtenidos a traves del group-by


            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Generación de comandos para seleccionar el estado de un objeto workflow en el flujo de trabajo.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Objeto unico WorkFlo que identifica el objeto de negocio en el Workflow.</param>
    ''' <param name="aEstados">Array con la relación de identificadores de los estados que se desea consultar su
    ''' existencia en el sistema para el objeto sobre el que se aplica.</param>
    ''' <returns>IDbCommand. Capa de datos de comandos base genérica.</returns>
    ''' <remarks>Devuelve el número de estados asociados a un determinado documento. 
    ''' En La consulta se busca que el id_objeto_Workflow coincida con el parámetro del estado o con los estados del objeto
    ''' y en el array de estados pasados por parámetro y con fecha de finalización de estado no nula.
    '''</remarks>
    Public Function dbCmdSelectEstadosWorkflow(ByVal iIdObjetoWorkflow As Integer, _
                                               ByVal aEstados() As Constantes.EstadosWorkflow) As IDbCommand
        ' Builds a count of finished workflow processes of one object, limited to the given
        ' process ids. The result is one row with Numero, which is 0 when nothing matches.
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(550)
            Dim iEstado As Integer

            oSB.Append(" SELECT     COUNT(Id_Objeto) AS Numero ")
            oSB.Append(" FROM         WORKFLOW_Procesos_Objetos ")

            ' Unlike the document queries, this counts finished rows: Fecha_Final must be set.
            ' There is no DISTINCT, so a process finished twice for the object counts twice.
            oSB.Append(" WHERE     (Id_Objeto = " & CStr(iIdObjetoWorkflow) & ") AND (NOT (Fecha_Final IS NULL)) ")
            oSB.Append(" AND (")

            For iEstado = 0 To aEstados.Length - 1
                ' The Integer index converts to Boolean, and zero is False. OR is therefore
                ' written only before the second and later processes.
                If iEstado Then
                    oSB.Append(" OR ")
                End If
                ' Each value of aEstados is written as an ID_Proceso, so the enum values must
                ' match WORKFLOW_Procesos ids.
                oSB.Append(" ID_Proceso = " & CStr(aEstados(iEstado)) & "  ")
            Next
            oSB.Append(" )")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Selecciona un ESTADO documento para generar su comando
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente que contiene el documento.</param>
    ''' <param name="iIdDocumento">Identificador del documento.</param>
    ''' <param name="iEstado">Identificador del estado actual que se ha de comprobar</param>
    ''' <returns>Idbcommad, Capa de datos de comandos base genérica.</returns>
    ''' <remarks>En la consulta se busca que el id_expediente; id_Documento y id_estado_documento coincidan con los parámetros pasados.</remarks>
    Friend Function dbCmdSelectEstadoDocumento(ByVal iIdExpediente As Integer, _
                                      ByVal iIdDocumento As Integer, _
                                      ByVal iEstado As Constantes.EstadosDocumento _
                                       ) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(550)

            ' Returns every open row of the given state for the document. An empty result means
            ' the state is not open. Several rows are returned if it is open more than once.
            oSB.Append("SELECT ESTADOS_DOCUMENTOS.*  FROM ")
            oSB.Append("ESTADOS_DOCUMENTOS INNER JOIN ")
            oSB.Append("DOCUMENTOS ON ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow ")

            oSB.Append("WHERE ")

            oSB.Append(" ( DOCUMENTOS.ID_EXPEDIENTE = " & CStr(iIdExpediente) & ")")

            oSB.Append(" AND ( DOCUMENTOS.ID_DOCUMENTO = " & CStr(iIdDocumento) & ")")

            oSB.Append(" AND ( ESTADOS_DOCUMENTOs.FECHA_FINAL IS NULL ) ")

            oSB.Append(" AND ( ESTADOS_DOCUMENTOs.id_estado_documento=" & CStr(iEstado) & ") ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Obtiene la fecha_Inicial del último estado activo terminado que existe
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente que contiene el documento.</param>
    ''' <param name="iIdDocumento">Identificador del documento.</param>
    ''' <param name="iEstado">Identificador del estado actual que se ha de comprobar</param>
    ''' <returns>Idbcommand,Capa de datos de comandos base genérica.</returns>
    Friend Function dbCmdSelectFechaInicialUltimoEstado(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer, _
                                                   ByVal iEstado As Constantes.EstadosDocumento _
                                                    ) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(550)

            ' Looks only at finished rows of the state and takes the latest start date. Being an
            ' aggregate without GROUP BY, it always returns one row, with a null Fecha_Inicial
            ' when the state never finished.
            oSB.Append("SELECT max(fecha_inicial) as Fecha_Inicial  FROM ")
            oSB.Append("ESTADOS_DOCUMENTOS INNER JOIN ")
            oSB.Append("DOCUMENTOS ON ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow ")

            oSB.Append("WHERE ")

            oSB.Append(" ( DOCUMENTOS.ID_EXPEDIENTE = " & CStr(iIdExpediente) & ")")

            oSB.Append(" AND ( DOCUMENTOS.ID_DOCUMENTO = " & CStr(iIdDocumento) & ")")

            oSB.Append(" AND ( ESTADOS_DOCUMENTOs.FECHA_FINAL IS not NULL ) ")

            oSB.Append(" AND ( ESTADOS_DOCUMENTOs.id_estado_documento=" & CStr(iEstado) & ") ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Obtiene el último estado activo terminado que existe
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente que contiene el documento.</param>
    ''' <param name="iIdDocumento">Identificador del documento.</param>
    ''' <param name="iEstado">Identificador del estado actual que se ha de comprobar</param>
    ''' <returns>Idbcommand,Capa de datos de comandos base genérica.</returns>
    Friend Function dbCmdSelectInfoUltimoEstado(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iEstado As Constantes.EstadosDocumento _
                                               ) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(550)

            ' Takes the most recently modified row of the state, whether open or finished. The
            ' result is empty if the document never had that state. Rows with equal
            ' ultima_modificacion_fecha are returned in no fixed order.
            oSB.Append("SELECT top 1 * FROM ")
            ' SELECT * over the join returns columns of both tables, so the join key appears twice
            ' in the row.
            oSB.Append("ESTADOS_DOCUMENTOS INNER JOIN ")
            oSB.Append("DOCUMENTOS ON ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow ")

            oSB.Append("WHERE ")

            oSB.Append(" ( DOCUMENTOS.ID_EXPEDIENTE = " & CStr(iIdExpediente) & ")")

            oSB.Append(" AND ( DOCUMENTOS.ID_DOCUMENTO = " & CStr(iIdDocumento) & ")")

            ' No FECHA_FINAL filter here, unlike the other single-state queries.
            oSB.Append(" AND ( ESTADOS_DOCUMENTOs.id_estado_documento=" & CStr(iEstado) & ") ")

            oSB.Append(" order by ESTADOS_DOCUMENTOS.ultima_modificacion_fecha desc")
            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Obtiene todos los tipos de estados registrados
    ''' </summary>
    Friend Function dbCmdSelectTiposEstadosDocumento() As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(350)

            ' Ordered by id, so readers get a stable list of state types.
            oSB.Append(" SELECT id_estado_documento, Descripcion")
            oSB.Append(" FROM tipos_estados_documento ")
            oSB.Append(" order by id_estado_documento ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Obtiene todos los tipos de procesos workflow registrados
    ''' </summary>
    Friend Function dbCmdSelectWorkflowProcesos() As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder(350)

            ' Ordered by name rather than id, for display.
            oSB.Append(" SELECT id_Proceso, Nombre_Proceso")
            oSB.Append(" FROM WORKFLOW_Procesos ")
            oSB.Append(" order by Nombre_Proceso ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString())

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Obtiene el valor EnvioCompletoDocumento para un documento dado su identificador unico Workflow.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto de negocio asociado en el Workflow</param>
    ''' <returns>IDbCommand,Capa de datos de comandos base genérica</returns>
    Public Function dbCmdSelectEnvioCompletoDocumento(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder()

            oSB.Append("SELECT ")
            oSB.Append("ENVIOCOMPLETO FROM ")
            oSB.Append("DOCUMENTOS ")
            oSB.Append("WHERE ")

            ' Returns at most one value per workflow object, assuming the id is unique in
            ' DOCUMENTOS. No row is returned when the object has no document.
            oSB.Append("ID_OBJETO_UNICO_WORKFLOW  = " & CStr(iIdObjetoWorkflow) & " ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function


    ''' <summary>
    ''' Obtiene el Id_Tratamiento del Formato de un documento dado su identificador unico Workflow.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto de negocio asociado en el Workflow</param>
    ''' <returns>IDbCommand,Capa de datos de comandos base genérica</returns>
    Public Function dbCmdSelectTratamientoFisicoDocumento(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder()

            oSB.Append("SELECT ")
            oSB.Append("ID_TRATAMIENTO_FORMATO FROM ")
            oSB.Append("DOCUMENTOS ")
            oSB.Append("WHERE ")

            oSB.Append("ID_OBJETO_UNICO_WORKFLOW  = " & CStr(iIdObjetoWorkflow) & " ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Reads ID_Tipo_FORMATO of the order-book entry tied to the document of a workflow object. The
    ''' inner join matches on both expediente and documento, so a document without a libro_ordenes
    ''' entry yields no row.
    ''' </summary>
    Public Function dbCmdSelectTratamientoFisicoLibroOrdenes(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder()

            oSB.Append("SELECT ")
            oSB.Append("ID_Tipo_FORMATO FROM ")
            oSB.Append(" libro_ordenes inner join documentos on libro_ordenes.id_expediente=documentos.id_expediente and libro_ordenes.id_documento=documentos.id_documento ")
            oSB.Append("WHERE ")

            oSB.Append("ID_OBJETO_UNICO_WORKFLOW  = " & CStr(iIdObjetoWorkflow) & " ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Same as the order-book query but over libro_incidencias. Documents without an incidence
    ''' entry yield no row.
    ''' </summary>
    Public Function dbCmdSelectTratamientoFisicoLibroIncidencias(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder()

            oSB.Append("SELECT ")
            oSB.Append("ID_Tipo_FORMATO FROM ")

            oSB.Append(" libro_incidencias inner join documentos on libro_incidencias.id_expediente=documentos.id_expediente and libro_incidencias.id_documento=documentos.id_documento ")

            oSB.Append("WHERE ")

            oSB.Append("ID_OBJETO_UNICO_WORKFLOW  = " & CStr(iIdObjetoWorkflow) & " ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Obtiene el Id_Tratamiento del Formato de un documento dado su identificador unico Workflow.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del Expediente</param>
    ''' <param name="iIdDocumento">Identificador del Documento</param>
    ''' <returns>IDbCommand,Capa de datos de comandos base genérica</returns>
    Public Function dbCmdSelectTratamientoFisicoDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        ' Overload of the workflow-id form that finds the document by the expediente and documento
        ' pair instead.
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder()

            oSB.Append("SELECT ")
            oSB.Append("ID_TRATAMIENTO_FORMATO FROM ")
            oSB.Append("DOCUMENTOS ")
            oSB.Append("WHERE ")

            oSB.Append("ID_expediente = " & CStr(iIdExpediente) & " ")

            oSB.Append(" And ID_documento = " & CStr(iIdDocumento) & " ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function



    ''' <summary>
    ''' Obtiene el Id_TipoDeTrabajo de un documento dado su identificador unico Workflow.
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador del objeto de negocio asociado en el Workflow</param>
    ''' <returns>IDbCommand,Capa de datos de comandos base genérica</returns>
    Public Function dbCmdSelectTipoTrabajo(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        ' Reads ID_TIPO_TRABAJO for a workflow object. The result is empty when no document has
        ' that id.
        Dim oSB As System.Text.StringBuilder
        Dim oCmd As IDbCommand
        Try
            oSB = New System.Text.StringBuilder()

            oSB.Append("SELECT ")
            oSB.Append("ID_TIPO_TRABAJO FROM ")
            oSB.Append("DOCUMENTOS ")
            oSB.Append("WHERE ")

            oSB.Append("ID_OBJETO_UNICO_WORKFLOW  = " & CStr(iIdObjetoWorkflow) & " ")

            oCmd = Database.Item("DBCentral").NewCommand(oSB.ToString)

        Catch excepcion As Exception
            'limpiar comando
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return oCmd
    End Function

#End Region

End Module
