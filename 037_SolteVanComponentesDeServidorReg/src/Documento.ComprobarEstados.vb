' Answers state questions about a document in an expediente and decides which digital visador owns
' a workflow object. Most state checks count matching state records in the DBCentral database
' through ComprobarEstados. The composite checks (administrative approval, pre-visado, the
' tramitación tables) combine those results with the document's title type and the expediente's
' municipality. The workflow-ownership methods write in an update-then-insert or count-then-insert
' order and can enlist their commands in a caller's transaction. Every method logs an unexpected
' exception once and rethrows it as LogSavedException, while an exception that is already a
' LogSavedException passes through unchanged so it is not logged twice.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.Log
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Generic
Imports SolteVan.ComponentesDeServidor.Documento.GestionEconomica
Imports ZipForge
Imports itextsharp
Imports SolteVan.ComponentesDeServidor.GestionEconomica


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable


#Region "Private Methods"


#Region "Private Methods 6"
    ' Comprueba el usuario del estado indicado para documentos como titulos
    Public Function ComprobarUsuarioEstado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iEstado As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento) As String

        Dim sUsuario As String

        Try
            ' The query is restricted to the single requested state, so any row returned belongs
            ' to that state.
            Dim cmd As Data.IDbCommand = Consultas.dbCmdSelectEstadosDocumento(iIdDocumento, iIdExpediente, 2, New Constantes.EstadosDocumento() {iEstado})
            Dim dsEstados As New Data.DataSet

            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dsEstados, "EstadosDocumento")

            If dsEstados.Tables("EstadosDocumento").Rows.Count > 0 Then
                ' Only the first returned row is read; when no row exists sUsuario is never
                ' assigned and the function returns Nothing.
                sUsuario = dsEstados.Tables("EstadosDocumento").Rows(0).Item("ultima_modificacion_usuario")

            End If

            Return sUsuario
        Catch lse As LogSavedException
            ' Rethrowing LogSavedException before the general Catch keeps an error that was
            ' already logged from being logged a second time.
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' Comprueba la fecha del estado indicado para documentos como titulos
    Public Function ComprobarFechaEstado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iEstado As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento) As Date

        Dim dtFecha As Date

        Try
            ' Same query as ComprobarUsuarioEstado, but this reads the date of the state record
            ' instead of the user.
            Dim cmd As Data.IDbCommand = Consultas.dbCmdSelectEstadosDocumento(iIdDocumento, iIdExpediente, 2, New Constantes.EstadosDocumento() {iEstado})
            Dim dsEstados As New Data.DataSet

            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dsEstados, "EstadosDocumento")

            If dsEstados.Tables("EstadosDocumento").Rows.Count > 0 Then
                dtFecha = dsEstados.Tables("EstadosDocumento").Rows(0).Item("fecha_inicial")

            End If

            ' With no matching row dtFecha keeps the Date default (Date.MinValue), so callers
            ' cannot tell "no state" apart from a real date by exception.
            Return dtFecha
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds a single-row table summarising the tramitación flags of one document, plus the user
    ''' and date of its administrative approval.
    ''' </summary>
    Public Function CompruebaEstadosTramitacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Data.DataTable
        Dim cmd As Data.IDbCommand

        Try

            ' The column types are fixed here, so each value stored below is converted to Boolean,
            ' String or DateTime when it is assigned to the row.
            Dim dt As New Data.DataTable("EstadosTramitacion")
            Dim dr As Data.DataRow


            dt.Columns.Add("Baremado", System.Type.GetType("System.Boolean"))
            dt.Columns.Add("DatosEconomicosIntroducidos", System.Type.GetType("System.Boolean"))
            dt.Columns.Add("AprobadoAdministrativo", System.Type.GetType("System.Boolean"))
            dt.Columns.Add("AprobadoTecnico", System.Type.GetType("System.Boolean"))

            'Para los visados digitales controlamos tb el usuario i la fecha de aprobacion administrativa
            dt.Columns.Add("Usuario_AprobadoAdministrativo", System.Type.GetType("System.String"))
            dt.Columns.Add("Fecha_AprobadoAdministrativo", System.Type.GetType("System.DateTime"))

            dr = dt.NewRow
            ' DataRow column lookup falls back to a case-insensitive match, so "baremado" resolves
            ' to the "Baremado" column. Each flag costs its own database round trip, for six
            ' queries in total.
            dr("baremado") = Me.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Baremado)
            dr("DatosEconomicosIntroducidos") = Me.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.DatosEconomicosIntroducidos)
            dr("AprobadoTecnico") = Me.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico)
            dr("AprobadoAdministrativo") = Me.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoAdministrativo)

            ' These two lookups use the same state as the AprobadoAdministrativo flag, so when
            ' that flag is False the user and date come back as Nothing and Date.MinValue.
            dr("Usuario_AprobadoAdministrativo") = Me.ComprobarUsuarioEstado(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoAdministrativo)
            dr("Fecha_AprobadoAdministrativo") = Me.ComprobarFechaEstado(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoAdministrativo)

            dt.Rows.Add(dr)

            Return dt

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' The value returned is 1 unless one of the branches below lowers it. For example, a delivered
    ''' document that lacks any of the three early states returns 0. A document of title type 44
    ''' that passes the state check but has no renuncia row returns -2.
    ''' </summary>
    Public Function ComprobarAprobadoAdministrativo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        'devuelve 
        '        -2 si no aprobado administrativamente y no tiene renuncia
        '        -1 si no aprobado administrativamente y no hay PNP
        '         0 si no aprobado administrativo
        '         1 si no hay que comprobar aprobado administrativo
        Dim iRet As Integer = 1
        ' Created only to look up the expediente code for the PNP check; the Finally block
        ' releases the reference.
        Dim oExpediente As New Expediente
        Try
            'Por incidencia 2906 no se necesita efectuar comprobacion aprobado administrativo para entregado y modificacion tecnica

            Dim aEstados(2) As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento
            Dim iIdtipoTituloDoc As Integer

            aEstados(0) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DatosEconomicosIntroducidos
            aEstados(1) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado
            ' The array overload of ComprobarEstados is True only when all three of these states
            ' are recorded.
            aEstados(2) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.EnTramite

            'Primero comprobamos que no se encuentre en estado entregado y que no se encuentra en estados anteriores a la tramitación
            If ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Entregado) = False OrElse ComprobarEstados(iIdExpediente, iIdDocumento, aEstados) Then
                'Si es PNP de proyecto o visado de instalaciones electricas, comprobamos que esté
                '103: Visado PNP de Proyecto
                '140: PNP de Proyecto Instalaciones electricas
                iIdtipoTituloDoc = Me.iDameIdTituloDocumento(iIdExpediente, iIdDocumento)
                ' The title type is only looked up inside this branch, so documents that take the
                ' Else path never query it.
                If iIdtipoTituloDoc = 103 Or
                            iIdtipoTituloDoc = 140 Or
                            iIdtipoTituloDoc = 218 Then

                    ' For these title types the result becomes -1 when DameDocumentoDocumentacion
                    ' returns an empty first table for the document.
                    If Me.DameDocumentoDocumentacion(oExpediente.DameExpedienteCodigo(iIdExpediente), iIdDocumento).Tables(0).Rows.Count = 0 Then
                        iRet = -1
                    End If
                End If

                'Si es renuncia por funciones de colegiado, comprobamos que se suba la renuncia
                '44: renuncia por funciones de colegiado
                If iIdtipoTituloDoc = 44 Then

                    ' Type 44 is separate from the PNP types above, so -1 and -2 can never both
                    ' apply; a document ends with at most one of them.
                    If Me.GetDocumentoRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, -1).Tables(0).Rows.Count = 0 Then
                        iRet = -2
                    End If
                End If
            Else
                ' Reached when the document is Entregado and is missing at least one of the three
                ' earlier states.
                iRet = 0
            End If
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing

        End Try

        Return iRet
    End Function

    ' Comprueba si se debe permitir visar el tipo de documento
    Public Function ComprobarEstadosPreviosParaVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer) As Boolean
        ' bRet starts False, and it is set True only by the out-of-Galicia shortcut or by the
        ' combined state condition.
        Dim bRet As Boolean

        Dim oExpediente As New Expediente
        Dim dsEstados As New Data.DataSet
        ' Set to False by the out-of-Galicia shortcut so the baremado branch of the condition
        ' below is skipped.
        Dim bPrimeraComprobacion As Boolean = True

        Try
            'Si no me lo han pasado obtenemos el titulo del documento
            If iIdTipoDocumentoTitulo = -1 Then
                ' -1 is the sentinel meaning the caller did not supply the title type, so it is
                ' resolved from the document.
                iIdTipoDocumentoTitulo = Me.iDameIdTituloDocumento(iIdExpediente, iIdDocumento)
            End If

            'Comprobamos que no se trate de un proyecto/informe que requiera presentacion en el visado digital con tramitacion fuera de Galicia. En ese caso no se requiere baremar
            If Me.ComprobarTramitacionVisadoFueraGalicia(iIdExpediente, iIdDocumento) = True Then
                ' Documents presented in the digital visado and processed outside Galicia may be
                ' visado without baremación.
                bPrimeraComprobacion = False
                bRet = True
            End If

            ' Visado is allowed either when the title type needs no administrative review and the
            ' document is both Baremado and DatosEconomicosIntroducidos, or when the type needs
            ' review and the document is AprobadoAdministrativo. For example, type 124 without
            ' AprobadoAdministrativo yields False even if it is baremado.
            If (bPrimeraComprobacion = True AndAlso ComprobarIdTipoDocumentoTituloRequiereRevisionAdministrativa(iIdTipoDocumentoTitulo) = False AndAlso ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Baremado) = True AndAlso ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.DatosEconomicosIntroducidos) = True) OrElse
                (ComprobarIdTipoDocumentoTituloRequiereRevisionAdministrativa(iIdTipoDocumentoTitulo) AndAlso ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoAdministrativo)) Then
                bRet = True
            End If

            Return bRet
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The result is True only when the document's id_visado_tramite equals PresentadoTORTAFEN and
    ''' the expediente's first address has a municipality that passes the prefix test below; in
    ''' every other case it is False.
    ''' </summary>
    Public Function ComprobarTramitacionVisadoFueraGalicia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        'Devuelve si  se requiere la comprobacion de estados previos para el proyecto o informe
        Dim bRet As Boolean
        Dim oExpediente As Expediente
        Dim dsDirecciones As New DataSet
        Dim iMunicipio As Integer
        Try
            'Es proyecto/informe presentados en el visado digital
            If Me.DameValorCampoEnDocumento(Nothing, iIdExpediente, iIdDocumento, "id_visado_tramite") = ComponentesDeServidor.Constantes.tiposTramite.PresentadoTORTAFEN Then
                'Obtenemos el emplazamiento del expediente
                oExpediente = New Expediente
                ' The argument 2 is passed through to GetDirecciones as it stands; the result is
                ' read from the "Direcciones" table it fills.
                oExpediente.GetDireccionesExpediente(iIdExpediente, dsDirecciones, 2)

                If dsDirecciones.Tables("Direcciones").Rows.Count > 0 Then
                    ' Only the first address row is considered, even if the expediente has
                    ' several.
                    iMunicipio = dsDirecciones.Tables("Direcciones").Rows(0).Item("id_municipio")

                    'Comprobamos que el municipio no sea de Galicia
                    If ComprobarTramitacionFueradeGalicia(iMunicipio) Then bRet = True
                End If
            End If

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing
        End Try

        Return bRet

    End Function

    ''' <summary>
    ''' The result depends only on the leading digits of the id's decimal text.
    ''' </summary>
    Private Function ComprobarTramitacionFueradeGalicia(ByVal iIdEmplazamiento As Integer) As Boolean
        ' Funcion que comprueba dado un emplazmiento, verifica si iIdEmplazamiento Corresponde con un municipio fuera de Galicia
        Dim bRet As Boolean

        Try
            ' Zero or negative ids, including an unset municipality, always return False.
            If iIdEmplazamiento > 0 Then
                ' An id counts as outside when its text starts with none of the four prefixes. For
                ' example 28079 starts with "28" and returns True, while 15030 starts with "15"
                ' and returns False.
                If Not (iIdEmplazamiento.ToString.StartsWith("36") _
                        Or iIdEmplazamiento.ToString.StartsWith("27") _
                        Or iIdEmplazamiento.ToString.StartsWith("32") _
                        Or iIdEmplazamiento.ToString.StartsWith("15")) Then
                    bRet = True
                End If
            End If
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Returns True only for the six title types listed in the Case; any other id, including -1,
    ''' returns False.
    ''' </summary>
    Public Function ComprobarIdTipoDocumentoTituloRequiereRevisionAdministrativa(ByVal iIdTipoTituloDocumento As Integer) As Boolean
        Dim bRet As Boolean

        Try
            Select Case iIdTipoTituloDocumento
                Case 95, 'Visado PNP de Tasacion y peritacion
                    44, 'Renuncia por funciones de colegiado
                    125, 'Visado MP
                    124, 'Escrito de corrección
                    225, 'PNP Tasacion y Peritaciones Instalaciones Electricas (ITE)
                    224 'Escrito de corrección Instalaciones Electricas (ITE)

                    bRet = True
            End Select

            Return bRet
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when every requested state is present. For example, with three states and
    ''' a count of 3 the result is True, with a count of 2 it is False, and an empty array always
    ''' yields True because any count is at least 0.
    ''' </summary>
    Public Function ComprobarEstados(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal aEstados() As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento) As Boolean
        Dim cmd As Data.IDbCommand
        Dim iCount As Integer
        Dim bRet As Boolean = False

        Try
            ' The query returns a single count scalar, and the comparison below treats that count
            ' as the number of distinct requested states found.
            cmd = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, aEstados)
            iCount = Database.Item("DBCentral").GetScalarFromQuery(cmd)

            If iCount >= aEstados.Length Then
                bRet = True
            End If

            Return bRet

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds a single-row table of flags for the list view of documents, with one column per state
    ''' read in the query.
    ''' </summary>
    Public Function ComprobarEstadosParaListaDeDocumentos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Data.DataTable
        Dim cmd As Data.IDbCommand
        Dim dt As New Data.DataTable
        Dim ds As New Data.DataSet
        Dim iCount As Integer
        Dim aEstados(5) As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento

        Try
            aEstados(0) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteModificacionTecnica
            aEstados(1) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PreparadoParaRetirar
            aEstados(2) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retirado
            aEstados(3) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteAprobadoTecnico
            aEstados(4) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado
            aEstados(5) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DatosEconomicosIntroducidos

            Dim dr As Data.DataRow

            dt.Columns.Add("Retenido", System.Type.GetType("System.Boolean"))
            dt.Columns.Add("Preparado", System.Type.GetType("System.Boolean"))
            dt.Columns.Add("Retirado", System.Type.GetType("System.Boolean"))
            dt.Columns.Add("PendienteAprobadoTecnico", System.Type.GetType("System.Boolean"))
            dt.Columns.Add("Baremado", System.Type.GetType("System.Boolean"))
            dt.Columns.Add("DatosEconomicosIntroducidos", System.Type.GetType("System.Boolean"))

            ' All six states are fetched with one query, and the flags below are derived in memory
            ' rather than with a query per state.
            cmd = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, aEstados, False, True)
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, ds, "EstadosDocumento")

            dr = dt.NewRow()

            ' Select returns the matching rows, and their count is stored in a Boolean column, so
            ' 0 becomes False and any count of 1 or more becomes True.
            dr("Retenido") = ds.Tables("EstadosDocumento").Select("id_estado_documento=" & CStr(Constantes.EstadosDocumento.Retenido)).GetLength(0)
            dr("Preparado") = ds.Tables("EstadosDocumento").Select("id_estado_documento=" & CStr(Constantes.EstadosDocumento.PreparadoParaRetirar)).GetLength(0)
            dr("Retirado") = ds.Tables("EstadosDocumento").Select("id_estado_documento=" & CStr(Constantes.EstadosDocumento.Retirado)).GetLength(0)
            dr("PendienteAprobadoTecnico") = ds.Tables("EstadosDocumento").Select("id_estado_documento=" & CStr(Constantes.EstadosDocumento.PendienteAprobadoTecnico)).GetLength(0)
            dr("Baremado") = ds.Tables("EstadosDocumento").Select("id_estado_documento=" & CStr(Constantes.EstadosDocumento.Baremado)).GetLength(0)
            dr("DatosEconomicosIntroducidos") = ds.Tables("EstadosDocumento").Select("id_estado_documento=" & CStr(Constantes.EstadosDocumento.DatosEconomicosIntroducidos)).GetLength(0)
            dt.Rows.Add(dr)

            Return dt

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ' Función especial para los visados digitales; actualiza las relaciones entre Workflow, Titularidad y Vigencia de Objetos
    Public Sub InsertaWorkflowTitularidadObjeto(ByVal iIdEntidadVisador As Integer, ByVal iIdObjetoWorkflow As Integer, ByVal iIdTitular As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal oAuditValues() As Object)
        ' Delegates with Nothing as the transaction, so the commands run outside any transaction.
        Try
            InsertaWorkflowTitularidadObjeto(Nothing, iIdEntidadVisador, iIdObjetoWorkflow, iIdTitular, dtFechaInicial, dtFechaFinal, oAuditValues)

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ' Función especial para los visados digitales; actualiza las relaciones entre Workflow, Titularidad y Vigencia de Objetos
    Public Sub InsertaWorkflowTitularidadObjeto(ByVal dbtrans As Data.IDbTransaction, ByVal iIdEntidadVisador As Integer, ByVal iIdObjetoWorkflow As Integer, ByVal iIdTitular As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal oAuditValues() As Object)
        ' Upsert: the update is tried first, and the insert runs only when the update touched no
        ' row.
        Dim cmd1, cmd2 As Data.IDbCommand

        Try
            'En un futuro estas llamadas al visador digital se realizaran mediante webservices
            cmd1 = Consultas.dbCmdUpdateWorkflowTitularidadObjetos(iIdEntidadVisador, iIdObjetoWorkflow, iIdEntidadVisador, iIdObjetoWorkflow, iIdTitular, Now.ToShortDateString, Date.MinValue, oAuditValues)
            cmd2 = Consultas.dbCmdInsertWorkFlowTitularidadObjetos(iIdEntidadVisador, iIdObjetoWorkflow, iIdTitular, Now.ToShortDateString, Date.MinValue, oAuditValues)

            If dbtrans Is Nothing = False Then cmd1.Transaction = dbtrans

            ' ExecuteQuery's result is used as the affected row count; a value of 0 means no
            ' existing titularidad row matched, so a new one is inserted.
            If Database.Item("DBCentral").ExecuteQuery(cmd1) = 0 Then
                If dbtrans Is Nothing = False Then cmd2.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(cmd2)
            End If

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ' Función especial para los visados digitales; actualiza las relaciones entre Workflow, Titularidad y Vigencia de Objetos. Funciona sobre una transaccion
    Public Sub AsignaWorkflowTitularidadObjeto(ByVal dbtrans As Data.IDbTransaction, ByVal iIdEntidadVisador As Integer, ByVal iIdObjetoWorkflow As Integer, ByVal iIdTitular As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal oAuditValues() As Object)
        ' Unlike InsertaWorkflowTitularidadObjeto, this never updates an existing titularidad row.
        ' It inserts only when the workflow object has none yet.
        Dim cmd1, cmd2 As Data.IDbCommand

        Try
            ' The count is filtered only by workflow object, so a titular held by any entity
            ' blocks the insert.
            cmd1 = Consultas.dbCmdSelectCountWorkflowTitularidadObjetos(iIdObjetoWorkflow)

            If dbtrans Is Nothing = False Then cmd1.Transaction = dbtrans

            ' The insert command is built only on this branch, and it joins the same transaction
            ' as the count when one is given.
            If Database.Item("DBCentral").GetScalarFromQuery(cmd1) <= 0 Then
                cmd2 = Consultas.dbCmdInsertWorkFlowTitularidadObjetos(iIdEntidadVisador, iIdObjetoWorkflow, iIdTitular, Now.ToShortDateString, Date.MinValue, oAuditValues)

                If dbtrans Is Nothing = False Then cmd2.Transaction = dbtrans

                Database.Item("DBCentral").ExecuteQuery(cmd2)
            End If

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub


    ' Actualiza la asignación de Workflow en el Visador Digital
    Public Sub ActualizaWorkflowEntidadVisadorObjeto(ByVal iIdEntidadVisadorOriginal As Integer, ByVal iIdObjetoWorkflow As Integer, ByVal iIdEntidadVisador As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal oAuditValues() As Object)
        Dim cmd, cmd2 As Data.IDbCommand
        Try
            ' The command carries both the original and the new entity id, so it can move the
            ' assignment from one visador to the other.
            cmd = Consultas.dbCmdUpdateWorkflowEntidadVisadorObjetos(iIdEntidadVisadorOriginal, iIdObjetoWorkflow, iIdEntidadVisador, dtFechaInicial, dtFechaFinal, oAuditValues)
            Try
                ' A failure of this update is logged by the inner block and reaches the
                ' caller as LogSavedException.
                Database.Item("DBCentral").ExecuteQuery(cmd)
            Catch ex As Exception
                Log.Server.LogServer.SaveErrorInLogFile(ex)
                Throw New LogSavedException
            End Try

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Picks a visador for a workflow object that has no titular yet, using this order: the visador
    ''' of the expediente's last visado document, then the titular of a related document, then the
    ''' visador with the fewest pending documents, then a configured default. It then assigns that
    ''' visador as both entity and titular.
    ''' </summary>
    Public Sub AsignaWorkflowTitularidadVisadorObjeto(ByVal dbtrans As Data.IDbTransaction, ByVal iIdObjetoWorkflow As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal oAuditValues() As Object)
        Dim cmd1, cmd2 As Data.IDbCommand
        Dim iIdEntidadVisador As Integer

        Try
            cmd1 = Consultas.dbCmdSelectCountWorkflowTitularidadObjetos(iIdObjetoWorkflow)

            If dbtrans Is Nothing = False Then cmd1.Transaction = dbtrans

            ' When a titular already exists nothing is chosen or written.
            If Database.Item("DBCentral").GetScalarFromQuery(cmd1) <= 0 Then
                'Buscamos entidad a la que asginar
                Dim sIdEntidadTitularDefault As String

                ' When the setting is missing Get returns Nothing, and VB's string comparison
                ' treats Nothing as equal to "", so both cases take the hard-coded fallback id
                ' below.
                sIdEntidadTitularDefault = System.Configuration.ConfigurationSettings.AppSettings.Get("IdEntidadTitularObjetosWorkflowDefault")

                If sIdEntidadTitularDefault = "" Then
                    sIdEntidadTitularDefault = "53756"
                End If

                Dim dsVisador As New DataSet
                Dim iIdExpediente As Integer
                Dim iIdDocumento As Integer
                Dim iIdDocumentoVisado As Integer

                ' cmd1 is reused here for a different query; this and the later lookups are not
                ' enlisted in dbtrans.
                cmd1 = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
                Database.Item("DBCentral").GetDataSetFromQuery(cmd1, dsVisador, "InfoFromWorkflow")
                ' The first row is read unconditionally, so a workflow object with no linked
                ' document raises an exception that surfaces as LogSavedException.
                iIdExpediente = dsVisador.Tables("InfoFromWorkflow").Rows(0).Item("id_expediente")
                iIdDocumento = dsVisador.Tables("InfoFromWorkflow").Rows(0).Item("id_documento")

                ' Obtenemos el documento visado del expediente
                iIdDocumentoVisado = Me.DameUltimoDocumentoVisadoDeExpediente(iIdExpediente)

                ' A result of 0 means the expediente has no visado document, so the titular is
                ' taken from the documents related through CompruebaDocumentoAnterior.
                If iIdDocumentoVisado = 0 Then

                    cmd1 = Consultas.dbCmdSelectDocumentosEnExpedienteWorkflowTitularidadObjetos(iIdExpediente, Me.CompruebaDocumentoAnterior(iIdExpediente, iIdDocumento))
                    Database.Item("DBCentral").GetDataSetFromQuery(cmd1, dsVisador, "DocumentosTitulares")

                    If dsVisador.Tables("DocumentosTitulares").Rows.Count > 0 Then
                        iIdEntidadVisador = dsVisador.Tables("DocumentosTitulares").Rows(0).Item("id_entidad_visador")
                    End If
                Else
                    iIdEntidadVisador = Me.DameDocumentoVisador(iIdExpediente, iIdDocumentoVisado)
                End If


                ' A visador that is not found, or that is no longer in the configured list of
                ' active visadores, is replaced with the least-loaded one.
                If iIdEntidadVisador <= 0 OrElse CompruebaVisadorDigitalVigente(iIdEntidadVisador) = False Then
                    iIdEntidadVisador = Me.DameVisadorConMenosDocumentos()
                End If

                ' DameVisadorConMenosDocumentos returns 0 when its setting is missing or no rows
                ' come back, so the configured or hard-coded default is the last resort.
                If iIdEntidadVisador <= 0 Then
                    iIdEntidadVisador = CInt(sIdEntidadTitularDefault)
                End If

                ' The chosen visador is passed as both the entity and the titular.
                ' AsignaWorkflowTitularidadObjeto repeats the count check inside the same
                ' transaction before inserting.
                AsignaWorkflowTitularidadObjeto(dbtrans, iIdEntidadVisador, iIdObjetoWorkflow, iIdEntidadVisador, dtFechaInicial, dtFechaFinal, oAuditValues)
            End If

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when the active-visador setting is missing or the query returns no rows; otherwise
    ''' it returns the first row's id_entidad_visador as the query orders them.
    ''' </summary>
    Public Function DameVisadorConMenosDocumentos() As Integer
        'Devuelve el código del visador con menos documentos pendientes de visar
        Dim iIdVisador As Integer
        Dim cmd As Data.IDbCommand
        Dim ds As DataSet

        Try
            Dim sEntidadesVISDigVigentes As String = System.Configuration.ConfigurationSettings.AppSettings.Get("IdEntidadVisadoresDigitalesVigentes")
            Dim sPeriodoCtrlPdtesVisado As String = System.Configuration.ConfigurationSettings.AppSettings.Get("PeriodoControlDocumentosPendientesDeVisado")
            Dim dtFechaRef As Date

            ' The period setting is a number of days. For example, "30" sets the reference date to
            ' 30 days before now; without the setting, 1/1/1900 is used, so all pending documents
            ' count.
            If Not sPeriodoCtrlPdtesVisado Is Nothing Then
                dtFechaRef = Now.AddDays(-CDbl(sPeriodoCtrlPdtesVisado))
            Else
                dtFechaRef = CDate("1/1/1900")
            End If

            If Not sEntidadesVISDigVigentes Is Nothing Then
                ds = New DataSet

                ' Converting the date to a short date string and back drops the time of day, so
                ' the reference date falls at midnight.
                cmd = Consultas.dbCmdSelectCountDocumentosPendientesVisador(sEntidadesVISDigVigentes, CDate(dtFechaRef.ToShortDateString), True)
                Database.Item("DBCentral").GetDataSetFromQuery(cmd, ds, "CargaVisadores")

                ' ds.Tables(0) is the "CargaVisadores" table just filled, because the DataSet is
                ' newly created above.
                If ds.Tables(0).Rows.Count > 0 Then
                    iIdVisador = ds.Tables(0).Rows(0).Item("id_entidad_visador")
                End If
            End If
        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

        Return iIdVisador
    End Function

    ''' <summary>
    ''' Returns False whenever the active-visador setting is missing, whatever id is passed.
    ''' </summary>
    Public Function CompruebaVisadorDigitalVigente(ByVal iIdEntidadVisador As Integer) As Boolean
        'Comprueba que el visador de entrada sea un visador digital vigente
        Dim bRet As Boolean

        Try
            Dim sEntidadesVISDigVigentes As String = System.Configuration.ConfigurationSettings.AppSettings.Get("IdEntidadVisadoresDigitalesVigentes")

            If Not sEntidadesVISDigVigentes Is Nothing Then
                ' The setting is split on every run of non-digits and the id must match one piece
                ' exactly. For example, "12, 345;6" gives 12, 345 and 6, so 345 returns True and
                ' 34 returns False.
                If Array.IndexOf(System.Text.RegularExpressions.Regex.Split(sEntidadesVISDigVigentes, "\D+"), iIdEntidadVisador.ToString) >= 0 Then
                    bRet = True
                End If
            End If

        Catch lse As LogSavedException
            Throw lse
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

        Return bRet
    End Function


#End Region

#End Region
End Class
