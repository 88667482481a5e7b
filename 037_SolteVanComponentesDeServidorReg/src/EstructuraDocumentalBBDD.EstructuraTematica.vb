' Reads and assembles, as DataSets, the document structure of a file (expediente) and document,
' its archives, signature certificates, actions and review observations, and also the thematic
' structure defined for a branch and version; it also inserts new structure rows. Every query is
' built by ConsultasEstructuras or Consultas, run on the "DBCentral" database, and loaded into a
' named table of the DataSet the caller receives. Commands join the caller's transaction only when
' one is given, so the readers work both alone and inside an open write. The thematic readers form
' a chain: a branch or document resolves to a version, and the version is read with an optional
' filter. Each method logs an unexpected exception once and rethrows it as LogSavedException, so
' callers that catch that type do not log it again.
Imports System.Configuration
Imports Generic.Databases.Database
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Server


Partial Friend Class EstructuraDocumentalBBDD

#Region "Funciones Públicas"

    ''' <summary>
    ''' Builds the full structure of one document in a fixed order: structure rows, their archives,
    ''' actions when tracing is enabled, signature certificates, and then the review observations.
    ''' The actions query needs the Id_Estructura values read in the first step, so the structure
    ''' query has to run first.
    ''' </summary>
    Public Function DameEstructuraDocumental(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bIncluirFirmas As Boolean) As DataSet
        'Función que devuelve el Dataset de la estructura documental de un expediente segun su Id_Expediente
        Dim cmdSelectEstructuraDocumental As IDbCommand = Nothing
        Dim cmdSelectArchivosDeEstructuras As IDbCommand = Nothing
        Dim cmdSelectCertificadosDeFirmasActuales As IDbCommand = Nothing
        Dim cmdSelectCertificadosDeFirmasNuevos As IDbCommand = Nothing
        Dim cmdSelectAccionesDeEstructuras As IDbCommand
        Dim dsr As DataSet

        ' Holds the Id_Estructura of every structure row. It is filled only when tracing is
        ' enabled and passed as a list to the actions query.
        Dim arrayEstructuras As ArrayList
        Try
            Dim dsEstructuras As New DataSet
            ' Read from configuration on every call and converted with Visual Basic rules, so
            ' "True" or "1" turns on the actions query.
            Dim bActivarTraza As Boolean = CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Boolean)
            'Sacamos el DataSet de la Estructura Documental del Expediente
            cmdSelectEstructuraDocumental = ConsultasEstructuras.dbCmdSelectEstructuraDocumental(iIdExpediente, iIdDocumento)
            ' The transaction is attached only when the caller supplies one, so the query can see
            ' that transaction's uncommitted rows. With no transaction the command runs on its
            ' own.
            If Not dbtrans Is Nothing Then cmdSelectEstructuraDocumental.Transaction = dbtrans
            ' Every later step adds another named table to this same DataSet, so callers find each
            ' result by the table name given here and in the calls below.
            Database("DBCentral").GetDataSetFromQuery(cmdSelectEstructuraDocumental, dsEstructuras, "EstructuraDocumental")

            'Sacamos un DataSet de los Archivos de cada estructura
            cmdSelectArchivosDeEstructuras = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuras(iIdExpediente, iIdDocumento)
            If Not dbtrans Is Nothing Then cmdSelectArchivosDeEstructuras.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(cmdSelectArchivosDeEstructuras, dsEstructuras, "Archivos")

            'Sacamos un DataSet de las Acciones de cada estructura
            If bActivarTraza = True Then
                arrayEstructuras = New ArrayList()
                ' One entry per structure row. For rows with Id_Estructura 7 and 9 the actions
                ' query receives the list {7, 9}.
                For Each drw As DataRow In dsEstructuras.Tables("EstructuraDocumental").Rows
                    arrayEstructuras.Add(drw("Id_Estructura"))
                Next
                cmdSelectAccionesDeEstructuras = ConsultasEstructuras.m_dbCmdSelectTpAccionesEstructurasDeExpedientes(arrayEstructuras)
                If Not dbtrans Is Nothing Then cmdSelectAccionesDeEstructuras.Transaction = dbtrans
                Database("DBCentral").GetDataSetFromQuery(cmdSelectAccionesDeEstructuras, dsEstructuras, "AccionesEstructuraDocumental")
            End If
            'Traer los certificados de firma
            dsEstructuras.Tables.Add(Me.DameCertificadosDeFirmaParaDocumento(iIdExpediente, iIdDocumento, dbtrans).Tables("CertificadosDeFirmaParaDocumento").Copy())
            ' The certificates table was added unconditionally just above this check; this flag
            ' adds only the current and the new signature tables. The table is copied because a
            ' DataTable that already belongs to one DataSet cannot be added to another.
            If bIncluirFirmas Then
                cmdSelectCertificadosDeFirmasActuales = ConsultasEstructuras.dbCmdSelectCertificadosDeFirmaActuales(iIdExpediente, iIdDocumento)
                If Not dbtrans Is Nothing Then cmdSelectCertificadosDeFirmasActuales.Transaction = dbtrans
                Database("DBCentral").GetDataSetFromQuery(cmdSelectCertificadosDeFirmasActuales, dsEstructuras, "CertificadosDeFirmaActuales")

                'Se leen tambien las firmas nuevas
                cmdSelectCertificadosDeFirmasNuevos = ConsultasEstructuras.dbCmdSelectCertificadosDeFirmaNuevos(iIdExpediente, iIdDocumento)
                If Not dbtrans Is Nothing Then cmdSelectCertificadosDeFirmasNuevos.Transaction = dbtrans
                Database("DBCentral").GetDataSetFromQuery(cmdSelectCertificadosDeFirmasNuevos, dsEstructuras, "CertificadosDeFirmaNuevos")
            End If

            ' Returns an empty DataSet when the document has no last delivery. The count check
            ' below stops the method from trying to copy tables that were never created.
            dsr = DameComunicacionesVisado(dbtrans, iIdExpediente, iIdDocumento)
            If dsr.Tables.Count > 0 Then
                ' Both observation tables are copied together, because DameComunicacionesVisado
                ' creates them together when a delivery exists.
                dsEstructuras.Tables.Add(dsr.Tables("ObservacionesDocumento").Copy)
                dsEstructuras.Tables.Add(dsr.Tables("ObservacionesDocumentoVisadoUrgente").Copy)
            End If

            Return dsEstructuras

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been written to the log, so it is passed on
            ' unchanged to avoid logging it twice.
            Throw ex
        Catch ex As System.Exception
            ' Any other error is logged here and replaced by LogSavedException, so callers see a
            ' single exception type that has already been logged.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Each command is disposed only if it was created. When tracing is off the actions
            ' command is never built, and when signatures are not included the signature commands
            ' are never built.
            arrayEstructuras = Nothing
            If Not cmdSelectEstructuraDocumental Is Nothing Then
                cmdSelectEstructuraDocumental.Dispose()
                cmdSelectEstructuraDocumental = Nothing
            End If
            If Not cmdSelectArchivosDeEstructuras Is Nothing Then
                cmdSelectArchivosDeEstructuras.Dispose()
                cmdSelectArchivosDeEstructuras = Nothing
            End If
            If Not cmdSelectCertificadosDeFirmasActuales Is Nothing Then
                cmdSelectCertificadosDeFirmasActuales.Dispose()
                cmdSelectCertificadosDeFirmasActuales = Nothing
            End If
            If Not cmdSelectCertificadosDeFirmasNuevos Is Nothing Then
                cmdSelectCertificadosDeFirmasNuevos.Dispose()
                cmdSelectCertificadosDeFirmasNuevos = Nothing
            End If
            If Not cmdSelectAccionesDeEstructuras Is Nothing Then
                cmdSelectAccionesDeEstructuras.Dispose()
                cmdSelectAccionesDeEstructuras = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads the observations of a document for one delivery into two tables, plain and urgent
    ''' review. A delivery of 0 means "look up the last delivery first".
    ''' </summary>
    Friend Function DameComunicacionesVisado(ByVal dbtrans As IDbTransaction, _
                                                    ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Byte,
                                                    Optional ByVal iIdUltimaEntrega As Integer = 0) As DataSet
        Dim cmdSelectObservacionesDocumento As IDbCommand
        Dim dsr As New DataSet
        Try
            ' The default 0 triggers the lookup, so a caller that already knows the delivery saves
            ' one query. When the lookup gives 0 or less, no delivery exists and the method
            ' returns an empty DataSet.
            If iIdUltimaEntrega = 0 Then iIdUltimaEntrega = BuscarUltimaEntrega(dbtrans, iIdExpediente, iIdDocumento).Value
            If iIdUltimaEntrega > 0 Then

                cmdSelectObservacionesDocumento = ConsultasEstructuras.dbCmdSelectDocumentoObservaciones(iIdExpediente, iIdDocumento, iIdUltimaEntrega)
                If Not dbtrans Is Nothing Then cmdSelectObservacionesDocumento.Transaction = dbtrans
                Database("DBCentral").GetDataSetFromQuery(cmdSelectObservacionesDocumento, dsr, "ObservacionesDocumento")
                ' The first command is disposed before the variable is reused for the urgent
                ' query. The Finally block only sees the second command.
                cmdSelectObservacionesDocumento.Dispose()

                ' The extra True argument selects the urgent-review variant of the observations
                ' query. Its result goes into a table of its own.
                cmdSelectObservacionesDocumento = ConsultasEstructuras.dbCmdSelectDocumentoObservaciones(iIdExpediente, iIdDocumento, iIdUltimaEntrega, True)
                If Not dbtrans Is Nothing Then cmdSelectObservacionesDocumento.Transaction = dbtrans
                Database("DBCentral").GetDataSetFromQuery(cmdSelectObservacionesDocumento, dsr, "ObservacionesDocumentoVisadoUrgente")
            End If
            Return dsr
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Clearing the local variable here does not change the result, because the Return
            ' expression was evaluated before Finally ran.
            dsr = Nothing
            If Not cmdSelectObservacionesDocumento Is Nothing Then
                cmdSelectObservacionesDocumento.Dispose()
                cmdSelectObservacionesDocumento = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lighter variant of DameEstructuraDocumental: it loads only the EstructuraDocumental table,
    ''' with no archives, certificates, actions or observations.
    ''' </summary>
    Public Function DameTablaEstructuraDocumental(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        'Función que devuelve el Dataset de la estructura documental de un expediente segun su Id_Expediente
        Dim cmdSelectEstructuraDocumental As IDbCommand

        Try
            Dim dsEstructuras As New DataSet
            'Sacamos el DataSet de la Estructura Documental del Expediente
            cmdSelectEstructuraDocumental = ConsultasEstructuras.dbCmdSelectEstructuraDocumental(iIdExpediente, iIdDocumento)
            If Not dbtrans Is Nothing Then cmdSelectEstructuraDocumental.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(cmdSelectEstructuraDocumental, dsEstructuras, "EstructuraDocumental")

            Return dsEstructuras

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Resolves the branch type, lists the documentation types of that type for the given section
    ''' and grouping, turns them into a SQL filter, and delegates to
    ''' DameEstructuraDocumentalTematicaDeRama. The caller gets the DataSet returned by that
    ''' delegate, so the documentation-types table loaded here serves only to build the filter.
    ''' </summary>
    Public Function DameEstructuraDocumentalTematica(ByVal dbtrans As IDbTransaction, ByVal iIdRama As Integer, ByVal iTipoSeccion As Integer, ByVal iIdTipoAgrupacion As Integer, ByVal iIdVersion As Integer) As DataSet
        'Función que devuelve el Dataset de la estructura documental temática de una rama
        Dim cmdSelectEstructuraDocumental As IDbCommand
        Dim cmdSelectArchivosDeEstructuras As IDbCommand
        Dim cmdSelectCertificadosDeFirmasActuales As IDbCommand
        Dim cmdSelectAccionesDeEstructuras As IDbCommand
        Dim arrayEstructuras As ArrayList

        Try
            Dim dsEstructuras As New DataSet
            Dim bActivarTraza As Boolean = CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Boolean)
            ' The first query returns a single value, the branch type of iIdRama. It is needed
            ' because documentation types are defined per branch type, not per branch.
            cmdSelectEstructuraDocumental = Consultas.dbCmdSelectIdTipoRamaDeRama(iIdRama)
            If Not dbtrans Is Nothing Then cmdSelectEstructuraDocumental.Transaction = dbtrans
            Dim iIdTipoRama As Integer = Database("DBCentral").GetScalarFromQuery(cmdSelectEstructuraDocumental)
            ' Disposed before the variable is reused for the documentation-types query.
            cmdSelectEstructuraDocumental.Dispose()
            'Sacamos el DataSet de los tipos de documentación del tipo de rama
            cmdSelectEstructuraDocumental = ConsultasEstructuras.dbCmdSelectTpTiposDocumentacionDeTipoRama(iIdTipoRama, iTipoSeccion, iIdTipoAgrupacion, False)
            If Not dbtrans Is Nothing Then cmdSelectEstructuraDocumental.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(cmdSelectEstructuraDocumental, dsEstructuras, "Tipos_Tp_Ramas_Documentacion")

            Dim sFiltro As String
            For Each dr As DataRow In dsEstructuras.Tables("Tipos_Tp_Ramas_Documentacion").Rows
                ' Builds a comma-separated list of id_documentacion values. Rows with ids 5 and 8
                ' give "5,8,".
                sFiltro &= dr.Item("id_documentacion") & ","
            Next
            ' When the table is empty, sFiltro stays Nothing. Visual Basic compares Nothing as
            ' equal to "", so the filter is left empty and the later methods treat it as "no
            ' filter".
            If sFiltro <> "" Then
                ' Removes the trailing comma ("5,8," becomes "5,8"). The final filter then reads
                ' Estructura_documental.id_tipo_estructura in (1,2) And
                ' Estructura_documental.id_documentacion in (5,8).
                sFiltro = sFiltro.Substring(0, sFiltro.Length - 1)
                sFiltro = "Estructura_documental.id_tipo_estructura in (1,2) And Estructura_documental.id_documentacion in (" & sFiltro & ")"
            End If

            ' Both branches pass the version through. A 0 reaches
            ' DameEstructuraDocumentalTematicaDeRama, which then resolves the branch's last
            ' effective version.
            If iIdVersion = 0 Then
                dsEstructuras = DameEstructuraDocumentalTematicaDeRama(dbtrans, iIdRama, sFiltro, 0)
            Else
                dsEstructuras = DameEstructuraDocumentalTematicaDeRama(dbtrans, iIdRama, sFiltro, iIdVersion)
            End If

            Return dsEstructuras

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            arrayEstructuras = Nothing
            If Not cmdSelectEstructuraDocumental Is Nothing Then
                cmdSelectEstructuraDocumental.Dispose()
                cmdSelectEstructuraDocumental = Nothing
            End If
            If Not cmdSelectArchivosDeEstructuras Is Nothing Then
                cmdSelectArchivosDeEstructuras.Dispose()
                cmdSelectArchivosDeEstructuras = Nothing
            End If
            If Not cmdSelectCertificadosDeFirmasActuales Is Nothing Then
                cmdSelectCertificadosDeFirmasActuales.Dispose()
                cmdSelectCertificadosDeFirmasActuales = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the thematic structure for a document with no filter, using the latest version of the
    ''' branch found for that file and document.
    ''' </summary>
    Public Function DameEstructuraDocumentalTematicaDeDocumento(ByVal dbtrans As IDbTransaction, _
                                                                ByVal iIdExpediente As Integer, _
                                                                ByVal iIdDocumento As Integer) As DataSet
        'Función que devuelve el Dataset de la estructura documental temática de un expediente segun su Id_Expediente y Id_Documento
        Dim cmdSelectEstructuraDocumental As IDbCommand
        Dim cmdSelectArchivosDeEstructuras As IDbCommand
        Dim cmdSelectCertificadosDeFirmasActuales As IDbCommand
        Dim cmdSelectAccionesDeEstructuras As IDbCommand
        Dim arrayEstructuras As ArrayList

        Try
            Dim dsEstructuras As New DataSet
            Dim bActivarTraza As Boolean = CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Boolean)
            'Sacamos el DataSet de la Estructura Documental del Expediente
            Dim objDocumento As New Documento
            ' Documento resolves the last branch of the file for this document. That branch id
            ' drives the version lookup that follows.
            Dim iIdRama As Integer = objDocumento.DameUltimaRamaDeExpedienteEnIdTipoRama(dbtrans, iIdExpediente, iIdDocumento)
            ' An empty filter and version 0 ask for every structure of the latest version,
            ' together with all of its archives in one query.
            dsEstructuras = DameEstructuraDocumentalTematicaDeRama(dbtrans, iIdRama, "", 0)

            Return dsEstructuras

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            arrayEstructuras = Nothing
            If Not cmdSelectEstructuraDocumental Is Nothing Then
                cmdSelectEstructuraDocumental.Dispose()
                cmdSelectEstructuraDocumental = Nothing
            End If
            If Not cmdSelectArchivosDeEstructuras Is Nothing Then
                cmdSelectArchivosDeEstructuras.Dispose()
                cmdSelectArchivosDeEstructuras = Nothing
            End If
            If Not cmdSelectCertificadosDeFirmasActuales Is Nothing Then
                cmdSelectCertificadosDeFirmasActuales.Dispose()
                cmdSelectCertificadosDeFirmasActuales = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Resolves the version when it is not given and passes the filter through unchanged to the
    ''' version reader.
    ''' </summary>
    Public Function DameEstructuraDocumentalTematicaDeRama(ByVal dbtrans As IDbTransaction, _
                                                                ByVal iIdRama As Integer, _
                                                                ByVal sFiltro As String, _
                                                                ByVal iIdVersion As Integer) As DataSet
        'Función que devuelve el Dataset de la estructura documental temática de una rama
        Try
            If iIdVersion = 0 Then
                'Obtenemos la ultima version de la rama
                Dim cmdSelectUltimaVersion As IDbCommand = Consultas.dbCmdSelectUltimoIdVersionDeRamaConEfecto(iIdRama)
                cmdSelectUltimaVersion.Transaction = dbtrans
                iIdVersion = Database("DBCentral").GetScalarFromQuery(cmdSelectUltimaVersion)
                cmdSelectUltimaVersion.Dispose()
            End If

            Return DameEstructuraDocumentalTematicaDeVersion(dbtrans, sFiltro, iIdVersion)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads the thematic structure rows of one version, their archives, and, when tracing is
    ''' enabled, phase data. A non-empty filter switches the method to per-parent queries for child
    ''' structures and their archives.
    ''' </summary>
    Public Function DameEstructuraDocumentalTematicaDeVersion(ByVal dbtrans As IDbTransaction, _
                                                                ByVal sFiltro As String, _
                                                                ByVal iIdVersion As Integer) As DataSet
        'Función que devuelve el Dataset de la estructura documental temática de una versión
        Dim cmdSelectEstructuraDocumental As IDbCommand
        Dim cmdSelectArchivosDeEstructuras As IDbCommand
        Dim cmdSelectCertificadosDeFirmasActuales As IDbCommand
        Dim cmdSelectAccionesDeEstructuras As IDbCommand
        Dim arrayEstructuras As ArrayList

        Try
            Dim dsEstructuras As New DataSet
            Dim bActivarTraza As Boolean = CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Boolean)
            'Sacamos el DataSet de la Estructura Documental de la versión
            Dim objDocumento As New Documento
            ' The filter is passed to the query builder as a condition. It may be empty, or it may
            ' be the type-1/2 filter built by DameEstructuraDocumentalTematica.
            cmdSelectEstructuraDocumental = ConsultasEstructuras.dbCmdSelectTpEstructuraDocumentalTematicaUltimaVersionDeRama(iIdVersion, sFiltro)
            If Not dbtrans Is Nothing Then cmdSelectEstructuraDocumental.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(cmdSelectEstructuraDocumental, dsEstructuras, "EstructuraDocumental")

            Dim drEstructura As DataRow
            Dim dtEstructura As DataTable
            ' A copy of the parent rows is taken first. The loops below then walk a fixed snapshot
            ' while further queries load into the table of the same name.
            dtEstructura = dsEstructuras.Tables("EstructuraDocumental").Copy

            'Sacamos las estructuras hijas de cada estructura
            If sFiltro <> "" Then
                ' With a filter, the first query returned only the filtered parent structures.
                ' Their children must be fetched one parent at a time.
                For Each drEstructura In dtEstructura.Rows
                    ' The same command variable is reused on every pass, so the previous command
                    ' is disposed before a new one is built.
                    If Not cmdSelectEstructuraDocumental Is Nothing Then cmdSelectEstructuraDocumental.Dispose()
                    ' For a parent with id_estructura 12 the condition is "id_estructura_padre =
                    ' 12 And (Id_Tipo_estructura=3 or id_tipo_estructura=4) ", which selects only
                    ' type-3 and type-4 children of that parent.
                    cmdSelectEstructuraDocumental = ConsultasEstructuras.dbCmdSelectTpEstructuraDocumentalTematicaUltimaVersionDeRama(iIdVersion, "id_estructura_padre = " & drEstructura("id_estructura") & " And (Id_Tipo_estructura=3 or id_tipo_estructura=4) ")
                    If Not dbtrans Is Nothing Then cmdSelectEstructuraDocumental.Transaction = dbtrans
                    Database("DBCentral").GetDataSetFromQuery(cmdSelectEstructuraDocumental, dsEstructuras, "EstructuraDocumental")
                Next
            End If

            ' Without a filter, one query returns the archives of the whole version. With a
            ' filter, archives are read per parent, using the same child condition as the loop
            ' above.
            If sFiltro = "" Then
                'Sacamos un DataSet de los Archivos de cada estructura
                cmdSelectArchivosDeEstructuras = ConsultasEstructuras.dbCmdSelectArchivosDeEstructurasTematicas(iIdVersion, sFiltro)
                If Not dbtrans Is Nothing Then cmdSelectArchivosDeEstructuras.Transaction = dbtrans
                Database("DBCentral").GetDataSetFromQuery(cmdSelectArchivosDeEstructuras, dsEstructuras, "Archivos")
            Else
                For Each drEstructura In dtEstructura.Rows
                    If Not cmdSelectEstructuraDocumental Is Nothing Then cmdSelectEstructuraDocumental.Dispose()
                    ' This path uses the structure command variable, not
                    ' cmdSelectArchivosDeEstructuras, so it is disposed by the same reuse check
                    ' and the Finally block.
                    cmdSelectEstructuraDocumental = ConsultasEstructuras.dbCmdSelectArchivosDeEstructurasTematicas(iIdVersion, "id_estructura_padre = " & drEstructura("id_estructura") & " And (Id_Tipo_estructura=3 or id_tipo_estructura=4) ")
                    If Not dbtrans Is Nothing Then cmdSelectEstructuraDocumental.Transaction = dbtrans
                    Database("DBCentral").GetDataSetFromQuery(cmdSelectEstructuraDocumental, dsEstructuras, "Archivos")
                Next
            End If

            ' The phase queries run only when the "ActivarTraza" setting is on. Their ids come
            ' from the EstructuraDocumental table as it stands after the child queries.
            If bActivarTraza Then
                arrayEstructuras = New ArrayList()
                For Each drw As DataRow In dsEstructuras.Tables("EstructuraDocumental").Rows
                    arrayEstructuras.Add(drw("Id_Estructura"))
                Next
                ' First query: phases keyed by the collected structure ids, stored in TpFases.
                cmdSelectAccionesDeEstructuras = ConsultasEstructuras.dbCmdSelectTpFasesIdsEstructuraPadre(arrayEstructuras)
                If Not dbtrans Is Nothing Then cmdSelectAccionesDeEstructuras.Transaction = dbtrans
                Database("DBCentral").GetDataSetFromQuery(cmdSelectAccionesDeEstructuras, dsEstructuras, "TpFases")

                cmdSelectAccionesDeEstructuras.Dispose()
                ' Second query: phases of the version's thematic structures under the same filter,
                ' stored in TpFasesEstructuraDocumental.
                cmdSelectAccionesDeEstructuras = ConsultasEstructuras.dbCmdSelectTpFasesDeEstructurasTematicas(iIdVersion, False, sFiltro)
                If Not dbtrans Is Nothing Then cmdSelectAccionesDeEstructuras.Transaction = dbtrans
                Database("DBCentral").GetDataSetFromQuery(cmdSelectAccionesDeEstructuras, dsEstructuras, "TpFasesEstructuraDocumental")
            End If

            Return dsEstructuras

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            arrayEstructuras = Nothing
            If Not cmdSelectEstructuraDocumental Is Nothing Then
                cmdSelectEstructuraDocumental.Dispose()
                cmdSelectEstructuraDocumental = Nothing
            End If
            If Not cmdSelectArchivosDeEstructuras Is Nothing Then
                cmdSelectArchivosDeEstructuras.Dispose()
                cmdSelectArchivosDeEstructuras = Nothing
            End If
            If Not cmdSelectCertificadosDeFirmasActuales Is Nothing Then
                cmdSelectCertificadosDeFirmasActuales.Dispose()
                cmdSelectCertificadosDeFirmasActuales = Nothing
            End If
            If Not cmdSelectAccionesDeEstructuras Is Nothing Then
                cmdSelectAccionesDeEstructuras.Dispose()
                cmdSelectAccionesDeEstructuras = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Like DameEstructuraDocumental, but it always loads the actions, whatever the trace setting,
    ''' and reads neither archives nor certificates.
    ''' </summary>
    Public Function DameEstructuraDocumentalAcciones(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        'Función que devuelve el Dataset de la estructura documental de un expediente segun su Id_Expediente, con sus acciones
        Dim cmdSelectEstructuraDocumental As IDbCommand
        Dim cmdSelectArchivosDeEstructuras As IDbCommand
        Dim cmdSelectAccionesDeEstructuras As IDbCommand
        Dim arrayEstructuras As ArrayList

        Try
            Dim dsEstructuras As New DataSet
            'Sacamos el DataSet de la Estructura Documental del Expediente
            cmdSelectEstructuraDocumental = ConsultasEstructuras.dbCmdSelectEstructuraDocumental(iIdExpediente, iIdDocumento)
            If Not dbtrans Is Nothing Then cmdSelectEstructuraDocumental.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(cmdSelectEstructuraDocumental, dsEstructuras, "EstructuraDocumental")

            'Sacamos un DataSet de las Acciones de cada estructura
            arrayEstructuras = New ArrayList()
            ' Collects every Id_Estructura of the file's document structure. The actions query
            ' filters on this list.
            For Each drw As DataRow In dsEstructuras.Tables("EstructuraDocumental").Rows
                arrayEstructuras.Add(drw("Id_Estructura"))
            Next
            cmdSelectAccionesDeEstructuras = ConsultasEstructuras.m_dbCmdSelectTpAccionesEstructurasDeExpedientes(arrayEstructuras)
            If Not dbtrans Is Nothing Then cmdSelectAccionesDeEstructuras.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(cmdSelectAccionesDeEstructuras, dsEstructuras, "AccionesEstructuraDocumental")

            Return dsEstructuras

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            arrayEstructuras = Nothing
            If Not cmdSelectEstructuraDocumental Is Nothing Then
                cmdSelectEstructuraDocumental.Dispose()
                cmdSelectEstructuraDocumental = Nothing
            End If
            If Not cmdSelectArchivosDeEstructuras Is Nothing Then
                cmdSelectArchivosDeEstructuras.Dispose()
                cmdSelectArchivosDeEstructuras = Nothing
            End If
            If Not cmdSelectAccionesDeEstructuras Is Nothing Then
                cmdSelectAccionesDeEstructuras.Dispose()
                cmdSelectAccionesDeEstructuras = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Takes the certificate ids as one string and hands it to the query builder unchanged. It runs
    ''' without a transaction.
    ''' </summary>
    Public Function DameDatosFirmantesArchivo(ByVal sIdCertificadosDeFirmaTotales As String) As DataSet
        'Función que devuelve los datos de los firmantes de un archivo
        Dim cmdSelectDatosFirmantes As IDbCommand
        Try
            Dim dsFirmantes As New DataSet
            cmdSelectDatosFirmantes = ConsultasEstructuras.dbCmdSelectDatosFirmantes(sIdCertificadosDeFirmaTotales)
            Database("DBCentral").GetDataSetFromQuery(cmdSelectDatosFirmantes, dsFirmantes, "Firmantes")
            Return dsFirmantes

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not cmdSelectDatosFirmantes Is Nothing Then
                cmdSelectDatosFirmantes.Dispose()
                cmdSelectDatosFirmantes = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists the signature certificates that apply to a document, limited by the date on which its
    ''' files were signed.
    ''' </summary>
    Public Function DameCertificadosDeFirmaParaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dbtrans As IDbTransaction) As DataSet
        'Función que devuelve los certificados de Firma
        Dim cmdSelectCertificadosDeFirmaTotales As IDbCommand

        Try
            Dim objEstructuraDocumental As New EstructuraDocumental()
            ' The signing date comes from EstructuraDocumental and becomes a bound of the
            ' certificates query. The caller's transaction is passed along so that the date
            ' reflects uncommitted uploads.
            Dim dtmFechaSubidaFicheros As DateTime = objEstructuraDocumental.DameFechaFirmaFicherosEnDocumento(iIdExpediente, iIdDocumento, dbtrans)

            Dim dsResultado As New DataSet
            cmdSelectCertificadosDeFirmaTotales = ConsultasEstructuras.dbCmdSelectCertificadosDeFirmaTotales(iIdExpediente, iIdDocumento, dtmFechaSubidaFicheros)
            If Not dbtrans Is Nothing Then cmdSelectCertificadosDeFirmaTotales.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(cmdSelectCertificadosDeFirmaTotales, dsResultado, "CertificadosDeFirmaParaDocumento")

            Return dsResultado

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not cmdSelectCertificadosDeFirmaTotales Is Nothing Then
                cmdSelectCertificadosDeFirmaTotales.Dispose()
                cmdSelectCertificadosDeFirmaTotales = Nothing
            End If
        End Try
    End Function

    Public Function DameEstructuraBasica(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdiomaActual As Integer) As DataSet

        Try

            ' Any title id of zero or less is normalised to -1, meaning "no title". With no title,
            ' the method skips the structure lookup and returns Nothing.
            Dim iIdTituloDocumento As Integer = DameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento)
            If iIdTituloDocumento <= 0 Then
                iIdTituloDocumento = -1
            End If

            ' The presentation mode is read before the title check, so the lookup runs even when
            ' no title is found.
            Dim bModalidadPresentacion As Byte = DameDocumentoModalidadPresentacion(dbtrans, iIdExpediente, iIdDocumento)

            If iIdTituloDocumento <> -1 Then
                Return DameEstructuraSegunTipo(dbtrans, iIdTituloDocumento, iIdIdiomaActual, bModalidadPresentacion)
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

        ' Reached only when the title id is -1. Callers must be ready for Nothing instead of a
        ' DataSet.
        Return Nothing

    End Function

    ''' <summary>
    ''' Inserts one document-structure row and returns its new id. The id comes from the
    ''' "Estructura_Documental" sequence, so the caller receives the key without reading the row
    ''' back.
    ''' </summary>
    Public Function InsertarUnaEstructura(ByVal dbTrans As IDbTransaction, _
                                              ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer, _
                                              ByVal sIdPadre As String, _
                                              ByVal sIdDocumentacion As String, _
                                              ByVal sIdGrupoDocumental As String, _
                                              ByVal iIdTipoEstructura As Integer, _
                                              ByVal sTitulo As String, _
                                              ByVal iEnvioCompleto As Integer, _
                                              ByVal sIdEstructuraOriginal As String, _
                                              ByVal oAuditValues() As Object) As Integer
        Dim cmd As IDbCommand = Nothing
        Try
            Dim sqlColNames As String = ""
            Dim sqlValues As String = ""
            ' The audit column names and values are appended to the insert only when the audit
            ' columns exist. Otherwise both strings stay empty and the insert uses only the base
            ' columns.
            If Audit.IsAuditColumnsPresent() Then
                sqlColNames = Audit.GetSqlInsertIntoStringForAuditColumns()
                sqlValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            Dim iIdNuevaEstructura As Integer
            ' The id is reserved before the insert so that it can be written into the row and
            ' returned to the caller.
            iIdNuevaEstructura = Database("DBCentral").Sequences.GetNextSequence("Estructura_Documental")
            cmd = Consultas.dbCmdInsertEstructuraDocumental(iIdNuevaEstructura, iIdExpediente, iIdDocumento, sIdPadre, sIdDocumentacion, sIdGrupoDocumental, iIdTipoEstructura, sTitulo, iEnvioCompleto, sIdEstructuraOriginal, sqlColNames, sqlValues)
            ' The transaction is assigned as given. The overload without a transaction passes
            ' Nothing here.
            cmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(cmd)

            Return iIdNuevaEstructura

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Overload for structures with no original structure: it passes Nothing as
    ''' sIdEstructuraOriginal.
    ''' </summary>
    Public Function InsertarUnaEstructura(ByVal dbTrans As IDbTransaction, _
                                                 ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal sIdPadre As String, _
                                                 ByVal sIdDocumentacion As String, _
                                                 ByVal sIdGrupoDocumental As String, _
                                                 ByVal iIdTipoEstructura As Integer, _
                                                 ByVal sTitulo As String, _
                                                 ByVal iEnvioCompleto As Integer, _
                                                 ByVal oAuditValues() As Object) As Integer
        Try
            Return Me.InsertarUnaEstructura(dbTrans, iIdExpediente, iIdDocumento, sIdPadre, sIdDocumentacion, sIdGrupoDocumental, iIdTipoEstructura, sTitulo, iEnvioCompleto, Nothing, oAuditValues)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Overload with no transaction and no documental group: both reach the full insert as Nothing.
    ''' </summary>
    Public Function InsertarUnaEstructura(ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal sIdPadre As String, _
                                                 ByVal sIdDocumentacion As String, _
                                                 ByVal iIdTipoEstructura As Integer, _
                                                 ByVal sTitulo As String, _
                                                 ByVal iEnvioCompleto As Integer, _
                                                 ByVal oAuditValues() As Object) As Integer
        Try
            Return Me.InsertarUnaEstructura(Nothing, iIdExpediente, iIdDocumento, sIdPadre, sIdDocumentacion, Nothing, iIdTipoEstructura, sTitulo, iEnvioCompleto, oAuditValues)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

#End Region

End Class
