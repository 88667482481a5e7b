' Builds the SQL commands that a synchronisation process runs against the database registered as
' "DBCentral", without executing any of them. Most queries pick out rows whose id is negative,
' which the certificate comments treat as not yet synchronised. The sending queries also require
' an ACTUALIZACIONES_EXPEDIENTES row for the same expediente with ESPERANDO_IMPORTACION = 0. Every
' function follows one pattern: append SQL to a StringBuilder, create the command, and on any
' failure log the exception and throw LogSavedException. The caller owns and must dispose each
' returned command. Certificate reconciliation needs a fixed order: read the id pairs, run the
' update for each pair, then delete the negative certificates.
Imports SolteVan.ComponentesDeServidor
Imports Generic
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Imports SolteVan.ComponentesDeServidor.Arquitectos


#Region "Imports de S.D. 2.0"
Imports SolteVan.ComponentesDeServidor.Sincronizacion
#End Region

Partial Friend Module MejoraConsultas


#Region " Select Nuevos Usuarios "
    ''' <summary>
    ''' Returns a command that yields exactly one row with one column, Usuarios_Nuevos, even when no
    ''' user matches. It counts the users whose ID_ENTIDAD is negative, so a table with no such
    ''' users gives 0 rather than an empty result.
    ''' </summary>
    Public Function m_dbCmdSelectNuevosUsuarios() As IDbCommand

        Dim sqlSelect As New System.Text.StringBuilder

        Try

            sqlSelect.Append("SELECT COUNT(*) AS Usuarios_Nuevos")
            sqlSelect.Append(" FROM USUARIOS")
            sqlSelect.Append(" WHERE ID_ENTIDAD<0")

            m_dbCmdSelectNuevosUsuarios = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)

        Catch ex As Exception
            ' This recovery block recurs in every function here. If a command was already assigned
            ' to the return value, it is disposed and cleared before the error is handled. That
            ' way a partly built command is never left open for the caller.
            If m_dbCmdSelectNuevosUsuarios IsNot Nothing Then
                m_dbCmdSelectNuevosUsuarios.Dispose()
                m_dbCmdSelectNuevosUsuarios = Nothing
            End If

            ' The original exception is written to the log file and replaced by LogSavedException.
            ' Callers therefore only see that type and must read the log for the underlying cause.
            ' The caller gets no return value in this case.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function

#End Region

#Region " Check del número de colegiado "
    ''' <summary>
    ''' Returns one row per authorised architect and certificate pair whose validity window contains
    ''' the moment the command was built. ID_COLEGIADO comes from ARQ_AUTORIZADOS and NUMERO_SERIE
    ''' from CERTIFICADOS.
    ''' </summary>
    Public Function m_dbCmdCheckNumerosColegiado() As IDbCommand
        Dim sqlSelect As New System.Text.StringBuilder(187)
        Try
            sqlSelect.Append("SELECT ARQ_AUTORIZADOS.ID_COLEGIADO")
            sqlSelect.Append(" , CERTIFICADOS.NUMERO_SERIE")
            sqlSelect.Append(" FROM ARQ_AUTORIZADOS")
            ' The left outer join keeps architects whose ID_ENTIDAD has no certificate row, with
            ' NUMERO_SERIE as null. Such rows still have to pass the date filter below.
            sqlSelect.Append(" left outer JOIN CERTIFICADOS ON ARQ_AUTORIZADOS.ID_ENTIDAD=CERTIFICADOS.ID_ENTIDAD")
            ' Now is turned into a literal in the SQL text when the command is built, not when it
            ' runs, so a command kept and run later still checks against its build time. Both
            ' bounds are inclusive: with fecha_inicio_validez at 1 March and fecha_fin_validez at
            ' 31 March, a build time of 31 March at that same instant still passes.
            sqlSelect.Append(" where ( fecha_inicio_validez <= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ") ")
            sqlSelect.Append(" AND ( fecha_fin_validez >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " )")
            m_dbCmdCheckNumerosColegiado = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception
            If m_dbCmdCheckNumerosColegiado IsNot Nothing Then
                m_dbCmdCheckNumerosColegiado.Dispose()
                m_dbCmdCheckNumerosColegiado = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try
    End Function
#End Region

#Region " Selección de la máxima fecha de CERTIFICADOS "
    ''' <summary>
    ''' Returns a single row holding the latest ULTIMA_MODIFICACION_FECHA over all certificates.
    ''' When the table is empty, standard SQL MAX still returns one row, with a null value, so
    ''' callers have to handle null rather than an empty result.
    ''' </summary>
    Public Function m_dbCmdSelectMaximaFechaModificacionCetificados() As IDbCommand                                                 '09824

        ' The number passed to StringBuilder is only an initial capacity. The builder grows past
        ' it if the text is longer, so editing the SQL needs no change here.
        Dim sqlSelect As New System.Text.StringBuilder(117)                                                                         '09824

        Try

            ' The alias repeats the column name, so readers of the result look the value up under
            ' ULTIMA_MODIFICACION_FECHA just as for the raw column.
            sqlSelect.Append("SELECT max (ULTIMA_MODIFICACION_FECHA) AS ULTIMA_MODIFICACION_FECHA")                                 '09824
            sqlSelect.Append(" FROM CERTIFICADOS")                                                                                '09824

            m_dbCmdSelectMaximaFechaModificacionCetificados = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)                        '09824

        Catch ex As Exception
            If m_dbCmdSelectMaximaFechaModificacionCetificados IsNot Nothing Then                                                     '09824
                m_dbCmdSelectMaximaFechaModificacionCetificados.Dispose()                                                             '09824
                m_dbCmdSelectMaximaFechaModificacionCetificados = Nothing                                                             '09824
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function


#End Region

#Region " Select de los arquitectos autorizados "
    ''' <summary>
    ''' Reads every row of ARQ_AUTORIZADOS with no filter. It returns both the local and the server
    ''' synchronisation dates, the ID_COLEGIADO, the ESPROPIETARIO flag and firma_instalacion.
    ''' </summary>
    Public Function m_dbCmdSelectArqAutorizados() As IDbCommand
        Dim sqlSelect As New System.Text.StringBuilder(147)

        Try
            sqlSelect.Append(" SELECT ARQ_AUTORIZADOS.FECHA_ULTIMA_SINCRONIZACION , ")
            sqlSelect.Append("FECHA_ULTIMA_SINCRONIZACION_SERVIDOR , ARQ_AUTORIZADOS.ID_COLEGIADO , ")
            sqlSelect.Append("ARQ_AUTORIZADOS.ESPROPIETARIO, firma_instalacion")                                                 '09855
            sqlSelect.Append(" FROM ARQ_AUTORIZADOS")
            m_dbCmdSelectArqAutorizados = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception
            If m_dbCmdSelectArqAutorizados IsNot Nothing Then
                m_dbCmdSelectArqAutorizados.Dispose()
                m_dbCmdSelectArqAutorizados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like the previous query but without the server date and firma_instalacion. It adds
    ''' id_entidad and the nif from datos_entidades_entidades. The builder is created inside the Try
    ''' here, so the Finally still clears the variable whether or not construction succeeds.
    ''' </summary>
    Public Function m_dbCmdSelectArqAutorizadosDatos() As IDbCommand
        Dim sqlSelect As System.Text.StringBuilder
        Try
            sqlSelect = New System.Text.StringBuilder(147)
            sqlSelect.Append("SELECT arq_autorizados.fecha_ultima_sincronizacion , arq_autorizados.id_colegiado ")
            sqlSelect.Append(", arq_autorizados.espropietario, arq_autorizados.id_entidad, nif ")
            ' This is an inner join, so an authorised architect with no row in
            ' datos_entidades_entidades for its Id_Entidad drops out of the result entirely.
            sqlSelect.Append("FROM arq_autorizados inner join datos_entidades_entidades ")
            sqlSelect.Append(" ON arq_autorizados.Id_Entidad =  datos_entidades_entidades.Id_Entidad ")
            m_dbCmdSelectArqAutorizadosDatos = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception
            If m_dbCmdSelectArqAutorizadosDatos IsNot Nothing Then
                m_dbCmdSelectArqAutorizadosDatos.Dispose()
                m_dbCmdSelectArqAutorizadosDatos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try
    End Function

#End Region 'Select de los arquitectos autorizados

#Region " Select Fechas ultimas sincronizaciones "
    ''' <summary>
    ''' Returns the Fecha_ultima_Sincronizacion of the rows marked EsPropietario = 1. The result may
    ''' be empty or hold several rows, because nothing limits how many owners the table contains.
    ''' </summary>
    Public Function m_dbCmdSelectFechaUltimaSincro() As IDbCommand

        Dim sqlSelect As New System.Text.StringBuilder(147)

        Try
            sqlSelect.Append(" SELECT Fecha_ultima_Sincronizacion ")
            sqlSelect.Append(" FROM Arq_autorizados ")
            sqlSelect.Append(" WHERE EsPropietario=1 ")
            m_dbCmdSelectFechaUltimaSincro = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception

            If m_dbCmdSelectFechaUltimaSincro IsNot Nothing Then
                m_dbCmdSelectFechaUltimaSincro.Dispose()
                m_dbCmdSelectFechaUltimaSincro = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try
    End Function
#End Region 'Select Fechas ultimas sincronizaciones

#Region " Select de las Actualizaciones realizadas en Expedientes "
    Public Function m_dbCmdSelectActualizacionesExpedientes() As IDbCommand

        ' --------------------------
        ' DESCRIPCION ESTA SQL:
        ' --------------------------
        ' Esta SQL devuelve las actualizaciones de los expedientes descargados
        ' en el Servidor Local, junto con el código de estudio de cada expediente.
        '
        ' --------------------------
        ' PARAMETROS ESTA SQL: ninguno
        ' --------------------------

        Dim sqlSelect As New System.Text.StringBuilder(147)

        Try
            ' Each update row is repeated with all its columns plus the study code of its
            ' expediente. An expediente with three update rows therefore appears three times.
            sqlSelect.Append("SELECT ACTUALIZACIONES_EXPEDIENTES.* , ")
            sqlSelect.Append("EXPEDIENTES.EXPEDIENTE_CODIGO_ESTUDIO")
            sqlSelect.Append(" FROM ACTUALIZACIONES_EXPEDIENTES")
            ' The inner join drops update rows whose ID_EXPEDIENTE has no matching expediente.
            ' Such rows never reach the caller.
            sqlSelect.Append(" INNER JOIN EXPEDIENTES ON ")
            sqlSelect.Append("ACTUALIZACIONES_EXPEDIENTES.ID_EXPEDIENTE=EXPEDIENTES.ID_EXPEDIENTE")

            m_dbCmdSelectActualizacionesExpedientes = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception
            If m_dbCmdSelectActualizacionesExpedientes IsNot Nothing Then
                m_dbCmdSelectActualizacionesExpedientes.Dispose()
                m_dbCmdSelectActualizacionesExpedientes = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try
    End Function
#End Region 'SELECT ACTUALIZACIONES_EXPEDIENTES


#Region " Selección de Certificados con Id positivos para actualizar los Id en las instancias_firmas "      '03034
    ''' <summary>
    ''' Builds the pairing query that must run before m_dbCmdUpdateIdCertificadoInstanciasFirmas and
    ''' m_dbCmdDeleteCertificadosNegativos.
    ''' </summary>
    Public Function m_dbCmdSelectIdCertificadosActualizarInstanciasFirmas() As IDbCommand                 '03034

        ''---------------------------------------------- 
        ' * Devuelve los id_certificado antiguo (negativo)
        ' * y el id_certificado del mismo certificado antes de haberse enviado, que ya se ha sincronizado ( positivo).
        ''---------------------------------------------- 
        '                                      
        Dim sqlSelect As New System.Text.StringBuilder(273)                                               '03034

        Try

            sqlSelect.Append("SELECT ant.id_certificado as antiguoCertificado,nuevo.id_certificado as nuevoCertificado ")
            ' The table is joined to itself on numero_serie, so the same certificate stored under
            ' two ids forms one pair. For example, serial X held as id -4 and as id 12 yields
            ' antiguoCertificado = -4 and nuevoCertificado = 12.
            sqlSelect.Append("FROM certificados ant INNER JOIN certificados nuevo ON ant.numero_serie = nuevo.numero_serie ")
            ' Only pairs with a negative old id and a positive new id are kept. A serial that
            ' exists only with a negative id, or only with positive ids, produces no row.
            sqlSelect.Append(" where(ant.id_certificado < 0 And nuevo.id_certificado > 0) ")

            m_dbCmdSelectIdCertificadosActualizarInstanciasFirmas = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)         '03034

        Catch ex As Exception

            If m_dbCmdSelectIdCertificadosActualizarInstanciasFirmas IsNot Nothing Then                              '03034
                m_dbCmdSelectIdCertificadosActualizarInstanciasFirmas.Dispose()                                     '03034
                m_dbCmdSelectIdCertificadosActualizarInstanciasFirmas = Nothing                                     '03034
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Repoints instancias_firmas from one certificate id to another and is meant to be called once
    ''' per pair returned by the pairing query. It must run before the negative certificates are
    ''' deleted, because deleting them first would leave the pairing query with no negative rows to
    ''' match.
    ''' </summary>
    Public Function m_dbCmdUpdateIdCertificadoInstanciasFirmas(ByVal iAntiguoIdCertificado As Integer, ByVal iNuevoIdCertificado As Integer) As IDbCommand

        Dim sqlUpdate As New System.Text.StringBuilder(273)

        Try

            ' The two integers are concatenated straight into the text. For example,
            ' iAntiguoIdCertificado = -4 and iNuevoIdCertificado = 12 give "UPDATE
            ' instancias_firmas SET id_certificado = 12 where id_certificado = -4". Every
            ' signature row holding -4 is updated, and none are updated if no row holds it.
            sqlUpdate.Append("UPDATE instancias_firmas SET id_certificado = " & iNuevoIdCertificado)
            sqlUpdate.Append(" where id_certificado = " & iAntiguoIdCertificado)

            m_dbCmdUpdateIdCertificadoInstanciasFirmas = Database.Item("DBCentral").NewCommand(sqlUpdate.ToString)

        Catch ex As Exception

            If m_dbCmdUpdateIdCertificadoInstanciasFirmas IsNot Nothing Then
                m_dbCmdUpdateIdCertificadoInstanciasFirmas.Dispose()
                m_dbCmdUpdateIdCertificadoInstanciasFirmas = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlUpdate = Nothing
        End Try

    End Function
#End Region


#Region " DELETE CERTIFICADOS NEGATIVOS"
    ''' <summary>
    ''' Removes every certificate whose id is negative. Any instancias_firmas rows still pointing at
    ''' those ids must already have been moved by the update above, otherwise they are left
    ''' referring to ids that no longer exist.
    ''' </summary>
    Public Function m_dbCmdDeleteCertificadosNegativos() As IDbCommand                                               '03170 

        Dim sqlDelete As New System.Text.StringBuilder(82)                                                           '03170
        Try
            sqlDelete.Append("DELETE certificados.* ")
            sqlDelete.Append("FROM certificados ")
            sqlDelete.Append("WHERE id_certificado<0 ")

            m_dbCmdDeleteCertificadosNegativos = Database.Item("DBCentral").NewCommand(sqlDelete.ToString)            '03170
        Catch ex As Exception
            If m_dbCmdDeleteCertificadosNegativos IsNot Nothing Then                                                 '03170
                m_dbCmdDeleteCertificadosNegativos.Dispose()                                                         '03170
                m_dbCmdDeleteCertificadosNegativos = Nothing                                                         '03170
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlDelete = Nothing
        End Try

    End Function
#End Region

#Region " Select EXPEDIENTES A ENVIAR "
    ''' <summary>
    ''' Returns the new expedientes ready to be sent, meaning those with a negative ID_EXPEDIENTE
    ''' and an update row with ESPERANDO_IMPORTACION = 0. Each row carries the expediente columns,
    ''' its tarifa and tipologia, and CONDCONVENIDAS and OBSERVACIONES.
    ''' </summary>
    Public Function m_dbCmdSelectExpedientesNuevosEnviar() As IDbCommand

        Dim sqlSelect As New System.Text.StringBuilder(1016)                                            '09450

        Try
            ' CONDCONVENIDAS and OBSERVACIONES are read in the outer query, after the DISTINCT of
            ' the subquery. They take no part in removing duplicates and are attached by joining
            ' back to EXPEDIENTES on ID_EXPEDIENTE.
            sqlSelect.Append("SELECT subquery.* , ")
            sqlSelect.Append("EXPEDIENTES.CONDCONVENIDAS , ")
            sqlSelect.Append("EXPEDIENTES.OBSERVACIONES")
            ' The parentheses are spread over many appends. The outer "((" opened here is closed
            ' once by the "=0)))" that ends the WHERE, just before the subquery alias, and once by
            ' the final ")" after the join back to EXPEDIENTES. Adding or removing a join means
            ' rebalancing both places.
            sqlSelect.Append(" FROM ((")                                                                '09450
            ' DISTINCT removes the copies produced when an expediente has several update rows.
            ' Rows that differ in ID_TARIFA or ID_TIPOLOGIA stay separate, so an expediente with
            ' two tarifas and one tipologia comes out twice.
            sqlSelect.Append("SELECT DISTINCT EXPEDIENTES.ID_EXPEDIENTE AS ID_EXPEDIENTE , ")           '09450
            sqlSelect.Append("EXPEDIENTES.EXPEDIENTE_CODIGO , ")                                        '09834
            sqlSelect.Append("EXPEDIENTES.EXPEDIENTE_CODIGO_ESTUDIO , ")                                        '09834
            sqlSelect.Append("EXPEDIENTES.ID_CLASE_ENCARGO , ")                                         '09450
            sqlSelect.Append("EXPEDIENTES.ID_ESTATUS , ")                                               '09450
            sqlSelect.Append("EXPEDIENTES.FECHA_ENTRADA , ")                                            '09450
            sqlSelect.Append("EXPEDIENTES.FECHA_CIERRE , ")                                             '09450
            sqlSelect.Append("EXPEDIENTES.TITULO , ")                                                   '09450
            sqlSelect.Append("EXPEDIENTES.ID_TIPO_ENCARGANTE , ")                                       '09450
            sqlSelect.Append("EXPEDIENTES.ID_OBJETO_UNICO_AVISABLE , ")                                 '09450
            sqlSelect.Append("EXPEDIENTES.ULTIMA_MODIFICACION_FECHA , ")                                '09450
            sqlSelect.Append("EXPEDIENTES.ULTIMA_MODIFICACION_USUARIO , ")                              '09450
            sqlSelect.Append("EXPEDIENTES_TARIFAS.ID_TARIFA , ")                                        '09450
            sqlSelect.Append("EXPEDIENTES_TIPOLOGIAS.ID_TIPOLOGIA , ")                                  '09450
            sqlSelect.Append("EXPEDIENTES.ID_DELEGACION_ALMACEN , ")                                    '09450
            sqlSelect.Append("EXPEDIENTES.ANTECEDENTE")                                                     '09450

            ' The "((" here is closed by the ")" after the update join and the ")" after the
            ' tarifa join, which leaves the tipologia join as the last, unparenthesised step of
            ' the chain.
            sqlSelect.Append(" FROM ((EXPEDIENTES")                                                     '09597
            sqlSelect.Append(" INNER JOIN ACTUALIZACIONES_EXPEDIENTES ON ")                             '09450
            sqlSelect.Append("EXPEDIENTES.ID_EXPEDIENTE=")                                              '09450
            sqlSelect.Append("ACTUALIZACIONES_EXPEDIENTES.ID_EXPEDIENTE)")                              '09450
            ' The left joins keep expedientes that have no tarifa or tipologia, and return null
            ' ID_TARIFA or ID_TIPOLOGIA for them instead of dropping them.
            sqlSelect.Append(" LEFT JOIN EXPEDIENTES_TARIFAS ON ")                                      '09450
            sqlSelect.Append("EXPEDIENTES.ID_EXPEDIENTE=")                                              '09450
            sqlSelect.Append("EXPEDIENTES_TARIFAS.ID_EXPEDIENTE)")                                      '09597
            sqlSelect.Append(" LEFT JOIN EXPEDIENTES_TIPOLOGIAS ON ")                                      '09868
            sqlSelect.Append("EXPEDIENTES.ID_EXPEDIENTE=")                                              '09868
            sqlSelect.Append("EXPEDIENTES_TIPOLOGIAS.ID_EXPEDIENTE")                                    '09868


            ' Both conditions sit inside the subquery, so only expedientes that are both local
            ' (negative id) and not waiting for import reach the outer join.
            sqlSelect.Append(" WHERE ((EXPEDIENTES.ID_EXPEDIENTE<0)")                                   '09450
            sqlSelect.Append(" AND (ACTUALIZACIONES_EXPEDIENTES.ESPERANDO_IMPORTACION")         '04085 '09450
            sqlSelect.Append("=0))) subquery")                                                  '04085  '09450

            ' The join back to EXPEDIENTES is on the primary id returned by the subquery. It adds
            ' no rows, only the two extra columns, for each subquery row.
            sqlSelect.Append(" INNER JOIN EXPEDIENTES ON ")                                             '09597
            sqlSelect.Append(" subquery.ID_EXPEDIENTE=")                                             '09597
            sqlSelect.Append("EXPEDIENTES.ID_EXPEDIENTE)")                                             '09834

            m_dbCmdSelectExpedientesNuevosEnviar = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)

        Catch ex As Exception
            If m_dbCmdSelectExpedientesNuevosEnviar IsNot Nothing Then
                m_dbCmdSelectExpedientesNuevosEnviar.Dispose()
                m_dbCmdSelectExpedientesNuevosEnviar = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function
#End Region 'EXPEDIENTES A ENVIAR

#Region " SUPERFICIES A ENVIAR "
    ''' <summary>
    ''' Returns the surfaces with a negative ID_SUPERFICIE that belong to expedientes with an update
    ''' row not waiting for import. There is no DISTINCT, so the join yields one row per surface and
    ''' matching update row. The statement ends with a semicolon inside the text.
    ''' </summary>
    Public Function m_dbCmdSelectSuperficiesExpedientesAEnviar() As IDbCommand

        Dim sqlSelect As New System.Text.StringBuilder(713)

        Try

            '''SOLO OBTIENE LAS SUPERFICIES DE LOS EXPEDIENTES QUE SE VAYAN A ENVIAR*******************

            sqlSelect.Append("SELECT EXPEDIENTES_SUPERFICIES.ID_EXPEDIENTE , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_SUPERFICIE , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_HISTORICO , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_TIPO_SUPERFICIE , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_ESTRUCTURA , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_FASE , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.NUMERO_PLANTAS , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_TIPO_PLANTA , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.PLANTA , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_COEFICIENTE_USO_CT , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.SUPERFICIE , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_COEFICIENTE_USO_CU , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.CU , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.CT , ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_AGRUPACION , ") ' 10308
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.DOC_ORD")  ' 10711
            sqlSelect.Append(" FROM EXPEDIENTES_SUPERFICIES")
            sqlSelect.Append(" INNER JOIN ACTUALIZACIONES_EXPEDIENTES ON ")
            sqlSelect.Append("EXPEDIENTES_SUPERFICIES.ID_EXPEDIENTE=")
            sqlSelect.Append("ACTUALIZACIONES_EXPEDIENTES.ID_EXPEDIENTE")
            ' The filter is on the surface id, not on the expediente id. A new surface added to an
            ' already synchronised expediente, which has a positive id, is still selected as long
            ' as that expediente's update row has ESPERANDO_IMPORTACION = 0.
            sqlSelect.Append(" WHERE (((EXPEDIENTES_SUPERFICIES.ID_SUPERFICIE)<0)")
            sqlSelect.Append(" AND ACTUALIZACIONES_EXPEDIENTES.ESPERANDO_IMPORTACION=0);")                                          '09488

            m_dbCmdSelectSuperficiesExpedientesAEnviar = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception
            If m_dbCmdSelectSuperficiesExpedientesAEnviar IsNot Nothing Then
                m_dbCmdSelectSuperficiesExpedientesAEnviar.Dispose()
                m_dbCmdSelectSuperficiesExpedientesAEnviar = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function
#End Region 'SUPERFICIES A ENVIAR

#Region " CONCEPTOS ECONOMICOS A ENVIAR  "
    ''' <summary>
    ''' Returns only the ids of economic concepts with a negative id_concepto. The chain of joins
    ''' links each concept through conceptos_economicos_visado to the expediente and its update row,
    ''' and only rows with Esperando_Importacion = 0 are kept.
    ''' </summary>
    Public Function m_dbCmdSelectconceptosEconomicosNuevos() As IDbCommand

        Dim sqlSelect As New System.Text.StringBuilder(84)

        Try

            sqlSelect.Append("SELECT conceptos_economicos.id_concepto ")
            ' The inner joins drop concepts that have no visado row, or whose visado expediente
            ' has no update row. A concept linked to several visado rows or update rows appears
            ' once per combination.
            sqlSelect.Append("FROM (conceptos_economicos INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_Concepto = conceptos_economicos_visado.id_concepto)")                                      '09834
            sqlSelect.Append(" INNER JOIN Actualizaciones_Expedientes ON Actualizaciones_Expedientes.id_expediente = conceptos_economicos_visado.id_expediente")                 '09834
            sqlSelect.Append(" WHERE conceptos_economicos.id_concepto<0 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")                                                   '09834

            m_dbCmdSelectconceptosEconomicosNuevos = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception
            If m_dbCmdSelectconceptosEconomicosNuevos IsNot Nothing Then
                m_dbCmdSelectconceptosEconomicosNuevos.Dispose()
                m_dbCmdSelectconceptosEconomicosNuevos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function
#End Region 'CONCEPTOS ECONOMICOS A ENVIAR 

#Region " Select de las Minutas"
    ''' <summary>
    ''' Returns the ids of minutas with a negative id_minuta. Each minuta is reached through its
    ''' economic concept, the concept's visado row and the expediente's update row, which must have
    ''' Esperando_Importacion = 0.
    ''' </summary>
    Public Function m_dbCmdSelectMinutasNuevas() As IDbCommand

        Dim sqlSelect As New System.Text.StringBuilder(84)              '09488

        Try

            sqlSelect.Append("SELECT minutas.id_minuta ") ' 09441
            ' The minuta's own id decides whether it is new, so a new minuta under an existing
            ' concept, which has a positive id_concepto, is still selected.
            sqlSelect.Append("FROM ((minutas INNER JOIN conceptos_economicos ON minutas.id_Concepto = conceptos_economicos.id_concepto) ")   '09450  '09834
            sqlSelect.Append(" INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_Concepto = conceptos_economicos_visado.id_concepto)")        '09834
            sqlSelect.Append(" INNER JOIN Actualizaciones_Expedientes ON Actualizaciones_Expedientes.id_expediente = conceptos_economicos_visado.id_expediente")               '09834

            sqlSelect.Append(" WHERE minutas.id_minuta<0 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")   '09450

            m_dbCmdSelectMinutasNuevas = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception
            If m_dbCmdSelectMinutasNuevas IsNot Nothing Then
                m_dbCmdSelectMinutasNuevas.Dispose()
                m_dbCmdSelectMinutasNuevas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try
    End Function
#End Region

#Region " Select de ENCARGANTES a enviar "
    ''' <summary>
    ''' Returns the new entities, those with a negative id_entidad, that appear either directly as
    ''' encargantes of a document or as representatives of such encargantes. Both cases require a
    ''' document with ENVIOCOMPLETO = 1 in an expediente whose update row has esperando_importacion
    ''' = 0.
    ''' </summary>
    Public Function m_dbCmdSelectEncargantesNuevosEnviar() As IDbCommand

        Dim sqlSelect As New System.Text.StringBuilder(2164)

        Try

            ' The first branch links the entity through documentos_encargantes.id_encargante to
            ' the document. The document is matched on both id_documento and id_expediente, so a
            ' document id reused in another expediente does not match.
            sqlSelect.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , datos_entidades_entidades.id_tipo_entidad ")
            sqlSelect.Append(", datos_entidades_entidades.nif , datos_entidades_entidades.observaciones ")
            sqlSelect.Append(", datos_entidades_entidades.ultima_modificacion_fecha , datos_entidades_entidades.ultima_modificacion_usuario ")
            sqlSelect.Append("FROM ( expedientes ")                                                             '02189
            sqlSelect.Append("INNER JOIN ( documentos ")                                                        '02189
            sqlSelect.Append("INNER JOIN ( documentos_encargantes ")                                            '02189
            sqlSelect.Append("INNER JOIN datos_entidades_entidades ON documentos_encargantes.id_encargante ")   '02189
            sqlSelect.Append("= datos_entidades_entidades.id_entidad ) ON ( documentos.id_documento ")          '02189
            sqlSelect.Append("= documentos_encargantes.id_documento ) AND ( documentos.id_expediente ")         '02189
            sqlSelect.Append("= documentos_encargantes.id_expediente ) ) ON expedientes.id_expediente ")        '02189
            sqlSelect.Append("= documentos.id_expediente ) ")                                                   '02189

            sqlSelect.Append("INNER JOIN actualizaciones_expedientes ON expedientes.id_expediente = ")          '02189
            sqlSelect.Append("actualizaciones_expedientes.id_expediente ")                                      '02189

            sqlSelect.Append("WHERE ( ( ( datos_entidades_entidades.id_entidad ) <0 ) AND ( ( ")                '02189
            sqlSelect.Append("DOCUMENTOS.ENVIOCOMPLETO ) = 1 ) AND ( ( actualizaciones_expedientes.esperando_importacion ") '02189
            sqlSelect.Append(") = 0 ) ) ")                                                                    '02189

            ' UNION, unlike UNION ALL, removes duplicate rows between the branches. An entity that
            ' is both an encargante and a representative in sent documents therefore comes back
            ' once.
            sqlSelect.Append("UNION ")                                                                          '02189

            ' The second branch has the same column list as the first, which UNION needs because
            ' it pairs the columns of the two branches by position.
            sqlSelect.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , datos_entidades_entidades.id_tipo_entidad ")   '02189
            sqlSelect.Append(", datos_entidades_entidades.nif , datos_entidades_entidades.observaciones ")          '02189
            sqlSelect.Append(", datos_entidades_entidades.ultima_modificacion_fecha , datos_entidades_entidades.ultima_modificacion_usuario ") '02189
            sqlSelect.Append("FROM datos_entidades_entidades ")                                                     '02189
            sqlSelect.Append("INNER JOIN ( ( expedientes ")                                                     '02189
            sqlSelect.Append("INNER JOIN actualizaciones_expedientes ON expedientes.id_expediente = ")          '02189
            sqlSelect.Append("actualizaciones_expedientes.id_expediente ) ")                                    '02189
            sqlSelect.Append("INNER JOIN ( documentos ")                                                        '02189
            sqlSelect.Append("INNER JOIN ( encargantes_representantes ")                                        '02189

            ' encargantes_representantes is matched to documentos_encargantes on encargante,
            ' document and expediente together, so a representative only counts for the exact
            ' document where that encargante appears.
            sqlSelect.Append("INNER JOIN documentos_encargantes ON ( encargantes_representantes.id_encargante ") '02189
            sqlSelect.Append("= documentos_encargantes.id_encargante ) AND ( encargantes_representantes.id_documento ") '02189
            sqlSelect.Append("= documentos_encargantes.id_documento ) AND ( encargantes_representantes.id_expediente ") '02189
            sqlSelect.Append("= documentos_encargantes.id_expediente ) ) ON ( documentos.id_documento ")       '02189
            sqlSelect.Append("= documentos_encargantes.id_documento ) AND ( documentos.id_expediente ")        '02189
            sqlSelect.Append("= documentos_encargantes.id_expediente ) ) ON expedientes.id_expediente ")        '02189
            ' The entity is joined on id_representante rather than on the encargante, so this
            ' branch returns the representative's data, not that of the encargante it represents.
            sqlSelect.Append("= documentos.id_expediente ) ON datos_entidades_entidades.id_entidad ")           '02189
            sqlSelect.Append("= encargantes_representantes.id_representante ")                                  '02189

            sqlSelect.Append("WHERE ( ( ( datos_entidades_entidades.id_entidad ) <0 ) AND ( ( ")                '02189
            sqlSelect.Append("DOCUMENTOS.ENVIOCOMPLETO ) = 1 ) AND ( ( actualizaciones_expedientes.esperando_importacion ") '02189
            sqlSelect.Append(") = 0 ) ) ")                                                                      '02189

            m_dbCmdSelectEncargantesNuevosEnviar = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)

        Catch ex As Exception
            If m_dbCmdSelectEncargantesNuevosEnviar IsNot Nothing Then
                m_dbCmdSelectEncargantesNuevosEnviar.Dispose()
                m_dbCmdSelectEncargantesNuevosEnviar = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function
#End Region 'ENCARGANTES A ENVIAR AL SERVIDOR   '09392

#Region " Seleccionar los profesionales a enviar "
    ''' <summary>
    ''' Returns the new entities, those with a negative id_entidad, that appear as professionals on
    ''' documents. The same conditions apply: a document with ENVIOCOMPLETO = 1 in an expediente
    ''' whose update row has esperando_importacion = 0. DISTINCT collapses an entity listed on
    ''' several such documents into one row.
    ''' </summary>
    Public Function m_dbCmdSelectProfesionalesNuevosEnviar() As IDbCommand

        Dim sqlSelect As New System.Text.StringBuilder(2164)

        Try

            sqlSelect.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , datos_entidades_entidades.id_tipo_entidad ") '09469
            sqlSelect.Append(", datos_entidades_entidades.nif , datos_entidades_entidades.observaciones ")     '09469
            sqlSelect.Append(", datos_entidades_entidades.ultima_modificacion_fecha , datos_entidades_entidades.ultima_modificacion_usuario ") '09469
            ' Documentos_Profesionales is matched to Documentos on both Id_Expediente and
            ' Id_Documento, and the entity is matched through Id_Profesional.
            sqlSelect.Append(" FROM (Expedientes INNER JOIN ((Documentos INNER JOIN Documentos_Profesionales ON (Documentos.Id_Expediente = Documentos_Profesionales.Id_Expediente) ")    '02189                                                                                                                               '09392
            sqlSelect.Append(" AND (Documentos.Id_Documento = Documentos_Profesionales.Id_Documento)) INNER JOIN DATOS_ENTIDADES_Entidades ON Documentos_Profesionales.Id_Profesional = DATOS_ENTIDADES_Entidades.Id_Entidad) ") '02189                                                                  '09392
            sqlSelect.Append(" ON Expedientes.Id_Expediente = Documentos.Id_Expediente) INNER JOIN Actualizaciones_Expedientes ON ") '02189                                                                                                                                      '09392
            sqlSelect.Append(" Expedientes.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente ") '02189                                                                                                                                                                 '09392
            sqlSelect.Append(" WHERE ( ( ( datos_entidades_entidades.id_entidad ) <0 ) AND ( ( ")                '02189
            sqlSelect.Append("DOCUMENTOS.ENVIOCOMPLETO ) = 1 ) AND ( ( actualizaciones_expedientes.esperando_importacion ") '02189
            sqlSelect.Append(") = 0 ) ) ; ")                                                                                                                                                                     '02189

            m_dbCmdSelectProfesionalesNuevosEnviar = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)
        Catch ex As Exception
            If m_dbCmdSelectProfesionalesNuevosEnviar IsNot Nothing Then
                m_dbCmdSelectProfesionalesNuevosEnviar.Dispose()
                m_dbCmdSelectProfesionalesNuevosEnviar = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function
#End Region

#Region " Select de los datos de entidades "
    ''' <summary>
    ''' Returns the personal data rows whose id_entidad is in the given list. A null list fails on
    ''' Count, and that error is logged and rethrown as LogSavedException like any other failure.
    ''' </summary>
    Public Function m_dbCmdSelectDatosEntidadesPersonas(ByVal oArrayIds As ArrayList) As System.Data.IDbCommand
        'DESCRIPCION SQL:
        'Selecciona las entidades de la tabla de entidades que se pasan por parámetro

        Dim sqlSelect As New System.Text.StringBuilder(552)

        Try
            sqlSelect.Append("SELECT datos_entidades_personas.id_entidad , datos_entidades_personas.nombre ")
            sqlSelect.Append(", datos_entidades_personas.apellido1 , datos_entidades_personas.apellido2 ")
            sqlSelect.Append(", datos_entidades_personas.fecha_nacimiento , datos_entidades_personas.sexo ")
            sqlSelect.Append(", datos_entidades_personas.esarquitecto , datos_entidades_personas.esencargante ")
            sqlSelect.Append(", datos_entidades_personas.esempleado , datos_entidades_personas.ultima_modificacion_fecha ")
            sqlSelect.Append(", datos_entidades_personas.ultima_modificacion_usuario ")
            sqlSelect.Append("FROM datos_entidades_personas ")
            sqlSelect.Append("WHERE ")

            ' An empty list produces the condition "1 = 0". The statement stays valid after "WHERE
            ' " and returns no rows instead of failing to parse.
            If oArrayIds.Count > 0 Then
                For i As Integer = 0 To oArrayIds.Count - 1
                    ' " OR " is written before every term but the first, so there is no leading or
                    ' trailing OR. For example, ids -3 and -7 give
                    ' "(datos_entidades_personas.id_entidad = -3) OR
                    ' (datos_entidades_personas.id_entidad = -7)".
                    If i > 0 Then
                        sqlSelect.Append(" OR ")
                    End If
                    ' Each element goes through QueryLiteral.FromNumber to become a numeric
                    ' literal. The statement's length grows with the list, one condition per
                    ' element, and duplicate ids simply repeat a condition.
                    sqlSelect.Append("(datos_entidades_personas.id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(oArrayIds(i)) & ") ")
                Next
            Else
                sqlSelect.Append(" 1 = 0 ")
            End If

            m_dbCmdSelectDatosEntidadesPersonas = Database.Item("DBCentral").NewCommand(sqlSelect.ToString)

        Catch ex As Exception
            If m_dbCmdSelectDatosEntidadesPersonas IsNot Nothing Then
                m_dbCmdSelectDatosEntidadesPersonas.Dispose()
                m_dbCmdSelectDatosEntidadesPersonas = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sqlSelect = Nothing
        End Try

    End Function
#End Region ' Datos_Entidades_personas

End Module
