' Reads the people linked to a document from the DBCentral database and returns them as named
' DataSet tables: colegiados (with their functions filled in), professionals and encargantes. It
' also returns related lookups such as folders, work types, attributes, phases, open incidents and
' archive ids. Most methods follow one pattern: build a command from Consultas, optionally attach
' the caller's transaction, fill a new DataSet under a fixed table name, and dispose the command
' in Finally. The DameColegiadosDeDocumento overloads chain down to the five-argument version,
' which does the real work. Errors are logged once and surface to callers as LogSavedException.
#Region "Imports"

Imports SolteVan.Utilidades
Imports System.Security.Cryptography.X509Certificates
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.ConvertidorDocumentos
Imports System.Web
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.Log
#End Region

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Métodos Públicos"

    ''' <summary>
    ''' Adds two tables, Colegiados and Encargantes, to the caller's DataSet. Each table is removed
    ''' first, so calling this again on the same DataSet replaces the tables instead of failing on a
    ''' duplicate name.
    ''' </summary>
    Public Sub DameDocumentoInfoColegiadosEncargantes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dSetResultados As DataSet)
        Dim dbCommand As IDbCommand = Nothing
        Try
            ' Colegiados
            If dSetResultados.Tables.Contains("Colegiados") = True Then dSetResultados.Tables.Remove("Colegiados")
            ' Uses the four-argument overload with no transaction and bDameColegiadosSociedades
            ' True. The table is copied because a DataTable can belong to only one DataSet, and
            ' the original still belongs to the DataSet returned by the overload.
            dSetResultados.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento, True).Tables(0).Copy)

            ' Encargantes
            If dSetResultados.Tables.Contains("Encargantes") = True Then dSetResultados.Tables.Remove("Encargantes")
            ' Passing False for the third argument gives the same query that
            ' DameEncargantesDeDocumento runs by default.
            dbCommand = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, False)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Encargantes")
            ' Clears the read-only flag on Porcentaje so callers can edit that column in the
            ' returned table. The line assumes the query returns a Porcentaje column; if it
            ' doesn't, the exception is logged and rethrown as LogSavedException.
            dSetResultados.Tables("Encargantes").Columns("Porcentaje").ReadOnly = False

        Catch exSQL As LogSavedException
            ' A LogSavedException has already been logged further down, so it passes straight
            ' through to avoid logging it twice.
            Throw exSQL
        Catch ex As Exception
            ' Any other exception is written to the log file and replaced by a bare
            ' LogSavedException. Callers therefore receive no details of the original error.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Fills one shared DataSet by calling three loaders in order: states, then colegiados and
    ''' encargantes, then technical data. Each loader adds its own tables, so a table name used by
    ''' two loaders would collide. The first failure stops the sequence, leaving only the tables
    ''' added so far.
    ''' </summary>
    Public Sub DameDocumentoInfoFinIntroduccionNuevoDocumento(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dSetResultados As DataSet)
        Try
            Me.DameDocumentoInfoEstados(iIdioma, iIdExpediente, iIdDocumento, dSetResultados)
            Me.DameDocumentoInfoColegiadosEncargantes(iIdExpediente, iIdDocumento, dSetResultados)
            Me.DameDocumentoInfoDatosTecnicos(iIdExpediente, iIdDocumento, dSetResultados)

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns two tables: NumIncidenciasAbiertasDocumento and PendienteModificacionTecnica. The
    ''' second holds the document's states filtered to PendienteModificacionTecnica only, so an
    ''' empty table means the document never reached that state.
    ''' </summary>
    Public Function DameIncidenciasAbiertasDocumento(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCommand, dbCmdEstados As IDbCommand

        Try
            Dim dSetResultados As New DataSet

            ' Obtiene el numero de incidencias abiertas del documento
            dbCommand = Consultas.dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "NumIncidenciasAbiertasDocumento")

            ' obtiene los estados pendiente de modificacion tecnica para ver si es vuelta atrás
            dbCmdEstados = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.PendienteModificacionTecnica})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEstados, dSetResultados, "PendienteModificacionTecnica")

            Return dSetResultados

        Catch exSQL As LogSavedException
            Throw exSQL
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            If dbCmdEstados IsNot Nothing Then dbCmdEstados.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Core colegiados loader. The other overloads all end up here. It fills a table named
    ''' Colegiados, relaxes the null rules on its key columns and then hands the table to
    ''' PreparaTablaConFuncionesDeColegiado, which receives the same transaction.
    ''' </summary>
    Public Function DameColegiadosDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bDameColegiadosSociedades As Boolean, ByVal iIdColegiado As Integer) As DataSet

        Dim dbCommand As IDbCommand

        Try
            Dim dSetResultados As New DataSet

            ' The smaller overloads pass 0 as iIdColegiado. bDameColegiadosSociedades is passed
            ' straight into the query.
            dbCommand = Consultas.dbCmdSelectColegiadosDeDocumento(iIdExpediente, iIdDocumento, bDameColegiadosSociedades, iIdColegiado)
            ' Attaching the caller's transaction lets the read see uncommitted changes made in
            ' that transaction. When dbtrans is Nothing the command runs without a transaction.
            dbCommand.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Colegiados")

            Dim oDtConColegiados As DataTable = dSetResultados.Tables("Colegiados")
            ' Lets rows added or edited later leave these columns blank without a
            ' ConstraintException. id_expediente and id_funcion are assumed to exist in the
            ' result; id_documento and nif are relaxed only if present.
            oDtConColegiados.Columns("id_expediente").AllowDBNull = True
            If oDtConColegiados.Columns.Contains("id_documento") Then oDtConColegiados.Columns("id_documento").AllowDBNull = True
            oDtConColegiados.Columns("id_funcion").AllowDBNull = True
            If oDtConColegiados.Columns.Contains("nif") Then oDtConColegiados.Columns("nif").AllowDBNull = True

            ' The table must be filled and relaxed before this call, since the helper works on the
            ' same table that is returned.
            PreparaTablaConFuncionesDeColegiado(dbtrans, dSetResultados.Tables("Colegiados"))
            oDtConColegiados = Nothing
            Return dSetResultados

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try
    End Function

    ''' <summary>
    ''' Loads colegiados for every colegiado of the document by forwarding 0 as the colegiado id.
    ''' </summary>
    Public Function DameColegiadosDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bDameColegiadosSociedades As Boolean) As DataSet
        Try
            Return Me.DameColegiadosDeDocumento(dbtrans, iIdExpediente, iIdDocumento, bDameColegiadosSociedades, 0)
        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Dame los profesionales de un documento
    ''' </summary>
    Public Function DameProfesionalesDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Dim dbCommand As IDbCommand

        Try
            Dim dSetResultados As New DataSet

            dbCommand = Consultas.dbCmdSelectProfesionalesDocumento(iIdExpediente, iIdDocumento)
            dbCommand.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Profesionales")

            Dim oDtConProfesionales As DataTable = dSetResultados.Tables("Profesionales")
            ' id_expediente is required in the result; id_documento and nif are relaxed only when
            ' the query returns them.
            oDtConProfesionales.Columns("id_expediente").AllowDBNull = True
            If oDtConProfesionales.Columns.Contains("id_documento") Then oDtConProfesionales.Columns("id_documento").AllowDBNull = True
            If oDtConProfesionales.Columns.Contains("nif") Then oDtConProfesionales.Columns("nif").AllowDBNull = True

            PreparaTablaConFuncionesDeProfesional(dbtrans, dSetResultados.Tables("Profesionales"))
            oDtConProfesionales = Nothing
            Return dSetResultados

        Catch exSQL As LogSavedException
            Throw exSQL
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try
    End Function

    'Dame los colegiados de un documento
    Public Function DameColegiadosDeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return Me.DameColegiadosDeDocumento(dbtrans, iIdExpediente, iIdDocumento, False)

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try
    End Function

    'Dame los colegiados de un documento
    Public Function DameColegiadosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return Me.DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento)

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Function
    'Dame los colegiados/sociedades de un documento
    Public Function DameColegiadosHistoricoDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet
        Dim dTableColegiados As DataTable

        Try
            dSetResultados = New DataSet()

            dbCommand = Consultas.dbCmdSelectColegiadosDeDocumentoYHistoricoSqlServer(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Colegiados")

            'Rellenamos la tabla con las funciones
            dTableColegiados = dSetResultados.Tables("Colegiados")

            PreparaTablaConFuncionesDeColegiado(Nothing, dTableColegiados)

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
        End Try

        ' Reached only when no exception was thrown, because every Catch branch rethrows.
        Return dSetResultados

    End Function

    ''' <summary>
    ''' Devuelve la informacion sobre los todos los colegiados para mostrar en la baja de un documento 
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <returns>Dataset con todos los colegiados del documento en una tabla, tablas con otras informaciones</returns>
    Public Function DameInfoBajaColegiadosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            ' The returned DataSet already holds a Colegiados table. Adding a second table named
            ' EfectosCobrados to it is safe only because that loader never creates one.
            dSetResultados = Me.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento)
            Dim imp As New ConceptosEconomicos()

            dSetResultados.Tables.Add(New DataTable("EfectosCobrados"))
            dSetResultados.Tables("EfectosCobrados").Columns.Add("EfectosCobrados", System.Type.GetType("System.Boolean"))
            Dim drEfectosCobrados As DataRow = dSetResultados.Tables("EfectosCobrados").NewRow()

            ' The flag comes from ConceptosEconomicos.bHayConceptosCobradosEnDocumento for the
            ' same expediente and documento.
            drEfectosCobrados(0) = imp.bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento)
            dSetResultados.Tables("EfectosCobrados").Rows.Add(drEfectosCobrados)

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' Comprueba la existencia de un colegiado autor en el documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iIdColegiado">Identificador del colegiado</param>
    ''' <returns>Booleano, True si el colegiado existe en el documento, False en caso contrario </returns>
    Public Function ExisteColegiadoEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As Boolean

        Dim dSetResultados As DataSet
        Dim bExisteColegiadoEnDocumento As Boolean
        Dim dbCommand As IDbCommand = Nothing

        Try
            dSetResultados = New DataSet

            dbCommand = Consultas.dbCmdSelectColegiadoEnDocumento(iIdColegiado, iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "ColegiadoEnDocumento")

            If dSetResultados.Tables("ColegiadoEnDocumento").Rows.Count > 0 Then bExisteColegiadoEnDocumento = True

            Return bExisteColegiadoEnDocumento

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dSetResultados = Nothing
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Dame los datos(fecha entrada) de un colegiado autor para añadirlo a un documento, 
    ''' además indica también, si ese colegiado es en si una Sociedad (pasada del año 9000), 
    ''' y la fecha es anterior al 16 de Junio de 2008
    ''' </summary>
    Public Function DameColegiadoEnDocumento(ByVal iIdColegiado As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmSelectColegiadoEnDocumento As IDbCommand = Nothing
        Dim dbCmdSelectDocumento As IDbCommand = Nothing

        Dim dsResultadoDocumento As DataSet
        Dim arch As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim Exp As Expediente

        Try
            dsResultadoDocumento = New DataSet()

            arch = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto()
            Exp = New Expediente()

            ' This first read is used only to get Fecha_Entrada. Its DataSet is thrown away when
            ' it is replaced a few lines below.
            dbCmdSelectDocumento = Consultas.dbCmdSelectDocumentos(iIdExpediente, CStr(iIdDocumento))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dsResultadoDocumento, "Documento")

            Dim dFechaAvisoDocumento As Date

            ' DataSet table lookup by name ignores case when only one table matches, so documento
            ' finds the Documento table. Example: no row, or a DBNull Fecha_Entrada, makes the
            ' current time the reference date.
            If dsResultadoDocumento.Tables("documento").Rows.Count > 0 _
                AndAlso dsResultadoDocumento.Tables("documento").Rows(0)("Fecha_Entrada") IsNot System.DBNull.Value Then
                dFechaAvisoDocumento = CDate(dsResultadoDocumento.Tables("documento").Rows(0)("Fecha_Entrada"))
            Else
                dFechaAvisoDocumento = Now
            End If

            ' dsResultadoDocumento now points to the DataSet returned for the colegiado and date.
            ' The tables added from here on go into that DataSet.
            dsResultadoDocumento = arch.DameInfoParaAñadirColegiadoDocumento(iIdColegiado, dFechaAvisoDocumento)

            dbCmSelectColegiadoEnDocumento = Consultas.dbCmdSelectColegiadoEnDocumento(iIdColegiado, iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmSelectColegiadoEnDocumento, dsResultadoDocumento, "ColegiadoEnDocumento")

            ' The earlier command is disposed before the variable is reused. Otherwise only the
            ' second command would be disposed in Finally.
            If dbCmdSelectDocumento IsNot Nothing Then dbCmdSelectDocumento.Dispose()
            dbCmdSelectDocumento = Consultas.dbCmdSelectDocumentos(iIdExpediente, CStr(iIdDocumento))
            ' The document is read again, because the Documento table loaded earlier belonged to
            ' the DataSet that was replaced.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dsResultadoDocumento, "Documento")

            ' Añadimos una columna mas que en principio es False
            dsResultadoDocumento.Tables("colegiados").Columns.Add("SocAnterior", System.Type.GetType("System.Boolean"))
            dsResultadoDocumento.Tables("colegiados").Rows(0)("SocAnterior") = False

            ' Comprobamos si el nº de colegiado es un colegiado 'mayor' (sociedad)
            If ((dsResultadoDocumento.Tables("Colegiados").Rows(0)("id_colegiado_actual") >= 9000) And (dsResultadoDocumento.Tables("Colegiados").Rows(0)("id_colegiado_actual") <= 9999)) Then
                ' Comprobamos si la fecha del documento es posterior al 16/06/2008
                If ((CDate(dFechaAvisoDocumento.ToShortDateString) > CDate("16/06/2008")) AndAlso (dsResultadoDocumento.Tables("colegiados").Rows.Count > 0)) Then
                End If
            End If

            ' En TEST y PRO ejecutó el procedimiento de GESTIONECONOMICA.OBFM_LY_TBL_COLEGIADOS_GI
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
                Dim oNav As New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
                Try
                    ' A copy is added because the returned table may already belong to another
                    ' DataSet.
                    Dim dtColegiadoBloqueado As DataTable = oNav.dTableGetColegiadosVisadoBloqueadoTesoreria(iIdColegiado)
                    dsResultadoDocumento.Tables.Add(dtColegiadoBloqueado.Copy)
                Catch ex As Exception
                Finally
                    oNav = Nothing
                End Try
            End If


        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCmSelectColegiadoEnDocumento IsNot Nothing Then dbCmSelectColegiadoEnDocumento.Dispose()
            If dbCmdSelectDocumento IsNot Nothing Then dbCmdSelectDocumento.Dispose()
            dbCmSelectColegiadoEnDocumento = Nothing
            dbCmdSelectDocumento = Nothing
            arch = Nothing
            Exp = Nothing

        End Try

        ' Returned only on success; the Finally block has already disposed both commands.
        Return dsResultadoDocumento
    End Function

    ''' <summary>
    ''' Convenience overload that passes bSoloEncargantes False, the same value
    ''' DameDocumentoInfoColegiadosEncargantes uses.
    ''' </summary>
    Public Function DameEncargantesDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Try
            Return Me.DameEncargantesDeDocumento(iIdExpediente, iIdDocumento, False)

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Fills a single Encargantes table. bSoloEncargantes goes straight into the query built by
    ''' Consultas.
    ''' </summary>
    Public Function DameEncargantesDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSoloEncargantes As Boolean) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet

            dbCommand = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, bSoloEncargantes)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Encargantes")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' Same as the three-argument overload, but the command joins dbTrans so it can read rows the
    ''' caller's transaction has not yet committed.
    ''' </summary>
    Public Function DameEncargantesDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSoloEncargantes As Boolean) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet

            dbCommand = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, bSoloEncargantes)
            dbCommand.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Encargantes")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' Dame los profesionales de un documento
    ''' </summary>
    Public Function DameProfesionalesDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Return Me.DameProfesionalesDeDocumento(Nothing, iIdExpediente, iIdDocumento)

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Reads the history query into a table named Encargantes, the same name the
    ''' current-encargantes loaders use, so callers can treat both results alike.
    ''' </summary>
    Public Function DameEncargantesHistoricoDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet
            dbCommand = Consultas.dbCmdSelectEncargantesHistoricoDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Encargantes")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' obtiene las carpetas donde se encuentra el documento
    ''' </summary>
    Public Function ObtenerCarpetas(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet
            dbCommand = Consultas.dbCmdSelectCarpetas(iIdExpediente, iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Carpetas")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' obtiene los tipos de trabajos activos, desechandos los que no se utilizan actualmente
    ''' </summary>
    Public Function ObtenerTiposTrabajos(ByVal iIdioma As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet
            dbCommand = Consultas.dbCmdSelectTiposTrabajos(iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "TiposTrabajo")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' obtiene los DocumentosRelaciones de un tramite
    ''' </summary>
    Public Function ObtenerDocumentosRelaciones(ByVal iIdioma As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet
            dbCommand = Consultas.dbCmdSelectDocumentosRelaciones(iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "DocumentosRelaciones")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' Obtiene el tipo de trámite de un expediente
    ''' </summary>
    Public Function ObtenerTipoTramite(ByVal iIdioma As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet
            dbCommand = Consultas.dbCmdSelectTipoTramite(iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "TipoTramite")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' Obtiene los atributos del documento
    ''' </summary>
    Public Function ObtenerAtributos(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCommand As IDbCommand = Nothing
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet
            dbCommand = Consultas.dbCmdSelectAtributosDocumento(iIdioma, iIdDocumento, iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Atributos")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' obtiene las fases de un documento
    ''' </summary>
    Public Function ObtenerFases(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCommand As IDbCommand
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet
            dbCommand = Consultas.dbCmdSelectFasesDocumento(iIdioma, iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Fases")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' obtiene las funcines de los colegiados 
    ''' </summary>
    Public Function ObtenerFuncionesColegiados(ByVal iIdioma As Integer) As DataSet
        Dim dbCommand As IDbCommand
        Dim dSetResultados As DataSet

        Try
            dSetResultados = New DataSet
            dbCommand = Consultas.dbCmdSelectFuncionesColegiados(iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSetResultados, "Funciones")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        Return dSetResultados

    End Function

    ''' <summary>
    ''' Obtiene los identificadores de los archivos generados hasta el momento por el documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">identificador del documento</param>
    ''' <returns>Un datatable con el identificador de los archivos generados por el documento</returns>
    Public Function ObtenerIdsArchivos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Dim dbCommand As IDbCommand = Nothing
        Dim dsResultado As DataSet
        Dim dtResultado As DataTable

        Try
            dsResultado = New DataSet

            dbCommand = Consultas.dbCmdSelectIdentificadorArchivo(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dsResultado, "IdsArchivos")
            dtResultado = dsResultado.Tables("IdsArchivos")

        Catch exSQL As LogSavedException
            Throw exSQL

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If dbCommand IsNot Nothing Then dbCommand.Dispose()

        End Try

        ' Reached only on success, when dtResultado has been assigned.
        Return dtResultado

    End Function

#End Region

End Class
