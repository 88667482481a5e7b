' Answers document-type questions by loading cached type tables into a local DataSet through
' TablasTipos.DameTabla and filtering them with DataTable.Select expressions, where "Fecha_Final
' IS NULL" keeps only rows still in force. Two public lookups find the TiposFases.Arquitecto-phase
' document types of a thematic group whose documentation is optional (Opcional = 1) in another
' document type's documentary group: one works for a single chosen type, the other for every
' non-architect type of every group. A third method builds incompatibility messages for a document
' type within an expediente. It tries fixed relation stages first, then configured restrictions,
' and stops at the first source that yields a message. A private helper reads a concurrency level
' from the DBCentral database. Each method passes an existing Generic.Log.LogSavedException on
' unchanged, and logs any other exception before replacing it with a new LogSavedException.
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.REGTYPES
Imports SolteVan.ComponentesDeServidor.REGLIBS
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports System.Xml.XPath
Imports GEST = SolteVan.ComponentesDeServidor.GestionEconomica
Imports SEG = SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.VariablesEtiquetas

Partial Public Class Documento
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Returns the distinct Id_Tipo_Documento_Titulo values of the thematic group's
    ''' TiposFases.Arquitecto wizard rows for which at least one documentation id from
    ''' GetIdsDocumentacion is active and optional in the documentary group of the selected document
    ''' type. Values are stored as read from the row, not converted to Integer, and the list is
    ''' empty when nothing qualifies. Example: candidates 5 and 7, selected group 3, only 7 has
    ''' documentation 12 with Opcional = 1 in group 3, result {7}.
    ''' </summary>
    Public Function GetIdsDocumentosTecnicos(ByVal iIdTipoDocumentoTituloSeleccionado As Integer, _
                                             ByVal iIdGrupoTematico As Integer) As ArrayList
        Dim oTablasTipos As TablasTipos
        Dim ds As DataSet
        Dim sFiltro As String
        Dim oRowConfiguracion As DataRow
        Dim iIdGrupoDocumentalSeleccionado As Integer
        Dim aIdsDocumentacion As ArrayList
        Dim aIdsDocumentos As ArrayList
        Dim iIdDocumentacion As Integer
        Dim _drsDocumentosGrupo() As DataRow

        Try
            aIdsDocumentos = New ArrayList

            ds = New DataSet
            oTablasTipos = New TablasTipos
            ' All three tables share ds, which is also handed to GetIdsDocumentacion inside the
            ' loop.
            oTablasTipos.DameTabla(ds, "Tipos_Documentos_Grupos_Documentales")
            oTablasTipos.DameTabla(ds, "Tipos_Wizard_Documentos_Grupos_Tematicos")
            oTablasTipos.DameTabla(ds, "Tipos_Grupos_Documentales_Documentacion")

            ' Only the first active row is used. If the selected type has no active documentary
            ' group, indexing (0) throws and the caller receives a LogSavedException.
            sFiltro = "Fecha_Final IS NULL AND Id_Tipo_Documento = " & iIdTipoDocumentoTituloSeleccionado
            iIdGrupoDocumentalSeleccionado = CType(ds.Tables("Tipos_Documentos_Grupos_Documentales") _
                                                    .Select(sFiltro)(0)("Id_Grupo_Documental"), Integer)

            ' The candidates are the wizard rows of the requested thematic group in phase
            ' TiposFases.Arquitecto, with no Fecha_Final filter on this table.
            sFiltro = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico & _
                        " AND Id_Tipo_Fase = " & TiposFases.Arquitecto
            _drsDocumentosGrupo = ds.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos") _
                                        .Select(sFiltro)

            For Each oRowConfiguracion In _drsDocumentosGrupo
                aIdsDocumentacion = New ArrayList
                ' These are the documentation ids of this candidate; each is tested against the
                ' selected documentary group below.
                aIdsDocumentacion = GetIdsDocumentacion(ds, _
                                                            CType(oRowConfiguracion("Id_Tipo_Documento_Titulo"), Integer))

                For Each iIdDocumentacion In aIdsDocumentacion
                    ' The test requires an active row that is optional for this documentation id
                    ' in the selected group. A non-optional or ended row does not qualify the
                    ' candidate.
                    sFiltro = "Fecha_Final IS NULL AND Opcional = 1 AND Id_Grupo_Documental = " & iIdGrupoDocumentalSeleccionado & _
                                " AND Id_documentacion = " & iIdDocumentacion

                    If ds.Tables("Tipos_Grupos_Documentales_Documentacion") _
                            .Select(sFiltro).Length > 0 Then

                        ' Contains keeps each document type once, even when several of its
                        ' documentation ids match or it appears in several wizard rows.
                        If Not aIdsDocumentos.Contains(oRowConfiguracion("Id_Tipo_Documento_Titulo")) Then
                            aIdsDocumentos.Add(oRowConfiguracion("Id_Tipo_Documento_Titulo"))
                        End If
                    Else

                    End If
                Next
            Next

            Return aIdsDocumentos

        Catch ex As Generic.Log.LogSavedException
            ' This exception has already been logged, so it is passed on without logging it again.
            Throw ex

        Catch ex As Exception
            ' Any other failure is logged here and replaced by a new LogSavedException, for
            ' example a missing row read at (0).
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            ds = Nothing
            oTablasTipos = Nothing

            aIdsDocumentacion = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds, for all thematic groups at once, what GetIdsDocumentosTecnicos computes for one
    ''' type. Each non-TiposFases.Arquitecto wizard document of a group acts as master. Each
    ''' TiposFases.Arquitecto document of the same group is then recorded with the first of its
    ''' documentation ids that is active and optional in the master's documentary group. The result
    ''' is a new DataSet with the single table DocumentacionAdicional, holding at most one row for
    ''' each master row and architect row visited.
    ''' </summary>
    Public Function GetIdsDocumentosTecnicosCompleto() As DataSet
        Dim oTablasTipos As TablasTipos
        Dim ds, _dataSet As DataSet
        Dim dt As DataTable
        Dim sFiltro As String
        Dim _drsDocumentosGrupo() As DataRow
        Dim _drGrupoTematico As DataRow
        Dim iIdGrupoTematico As Integer
        Dim _drsDocumentos() As DataRow
        Dim _drDocumentoGrupo As DataRow
        Dim _drDocumento As DataRow
        Dim iIdGrupoDocumental As Integer
        Dim iIdDocumento As Integer
        Dim iIdDocumentacion As Integer
        Dim aIdsDocumentacion As ArrayList
        Dim _drDocumentacion As DataRow

        Try
            _dataSet = New DataSet()
            ' The columns get no DataType, so they default to String and the integer ids are
            ' stored as text.
            dt = New DataTable("DocumentacionAdicional")
            dt.Columns.Add("IdGrupoTematico")
            dt.Columns.Add("IdTipoDocumentoMaestro")
            dt.Columns.Add("IdTipoDocumento")
            dt.Columns.Add("IdDocumentacion")

            ' The five tables share ds, which is also passed to GetIdsDocumentacion for each
            ' architect document.
            ds = New DataSet
            oTablasTipos = New TablasTipos
            oTablasTipos.DameTabla(ds, "Tipos_Documentos_Titulos")
            oTablasTipos.DameTabla(ds, "Tipos_Documentos_Grupos_Documentales")
            oTablasTipos.DameTabla(ds, "Tipos_Wizard_Grupos_Tematicos")
            oTablasTipos.DameTabla(ds, "Tipos_Wizard_Documentos_Grupos_Tematicos")
            oTablasTipos.DameTabla(ds, "Tipos_Grupos_Documentales_Documentacion")

            ' Every thematic group row is visited, with no Fecha_Final filter on the group table.
            For Each _drGrupoTematico In ds.Tables("Tipos_Wizard_Grupos_Tematicos").Rows
                iIdGrupoTematico = _drGrupoTematico("Id_Tipo_Grupo_Tematico")
                ' The masters are the group's wizard documents in any phase other than
                ' TiposFases.Arquitecto.
                sFiltro = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico & _
                            " AND Id_Tipo_Fase <> " & TiposFases.Arquitecto
                _drsDocumentos = ds.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltro)

                For Each _drDocumento In _drsDocumentos
                    iIdDocumento = _drDocumento("Id_Tipo_Documento_Titulo")

                    sFiltro = "Fecha_Final IS NULL AND Id_Tipo_Documento = " & iIdDocumento
                    ' A master without an active documentary group is skipped here instead of
                    ' making indexing (0) throw as in GetIdsDocumentosTecnicos. The same Select is
                    ' then run again to read the group id.
                    If ds.Tables("Tipos_Documentos_Grupos_Documentales").Select(sFiltro).Length > 0 Then
                        iIdGrupoDocumental = ds.Tables("Tipos_Documentos_Grupos_Documentales").Select(sFiltro)(0)("Id_Grupo_Documental")

                        ' This set depends only on the thematic group, so the same architect rows
                        ' are selected again for every master of the group.
                        sFiltro = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico & _
                        " AND Id_Tipo_Fase = " & TiposFases.Arquitecto
                        _drsDocumentosGrupo = ds.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltro)

                        For Each _drDocumentoGrupo In _drsDocumentosGrupo
                            aIdsDocumentacion = New ArrayList
                            aIdsDocumentacion = GetIdsDocumentacion(ds, _
                                                                        CType(_drDocumentoGrupo("Id_Tipo_Documento_Titulo"), Integer))

                            For Each iIdDocumentacion In aIdsDocumentacion
                                ' This is the same optional test as in GetIdsDocumentosTecnicos,
                                ' but made against the master's documentary group.
                                sFiltro = "Fecha_Final IS NULL AND Opcional = 1 AND Id_Grupo_Documental = " & iIdGrupoDocumental & _
                                            " AND Id_documentacion = " & iIdDocumentacion
                                If ds.Tables("Tipos_Grupos_Documentales_Documentacion").Select(sFiltro).Length > 0 Then
                                    ' Example: group 4, master 10 in documentary group 3, and
                                    ' architect document 20 whose ids 12 and 15 are both optional
                                    ' in group 3. This gives one row 4, 10, 20, 12, because only
                                    ' the first match is kept.
                                    _drDocumentacion = dt.NewRow
                                    _drDocumentacion("IdGrupoTematico") = iIdGrupoTematico
                                    _drDocumentacion("IdTipoDocumentoMaestro") = iIdDocumento
                                    _drDocumentacion("IdTipoDocumento") = _drDocumentoGrupo("Id_Tipo_Documento_Titulo")
                                    _drDocumentacion("IdDocumentacion") = iIdDocumentacion
                                    dt.Rows.Add(_drDocumentacion)

                                    ' Exit For leaves only the documentation loop, so the next
                                    ' architect document of the group is still checked for the
                                    ' same master.
                                    Exit For
                                Else

                                End If
                            Next
                        Next
                    End If
                Next
            Next

            ' The table is attached even when it has no rows, so a successful call always returns
            ' DocumentacionAdicional.
            _dataSet.Tables.Add(dt)
            Return _dataSet

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            ' The failure is logged once here and surfaced as a new LogSavedException, as in the
            ' other methods.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            ds = Nothing
            oTablasTipos = Nothing

            aIdsDocumentacion = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Reads the concurrency level of a document type for a branch and language through the command
    ''' from Consultas, run on DBCentral. It returns Nivel_Concurrencia only when the result has
    ''' exactly one table with exactly one non-DBNull level, otherwise -1. The ByRef description is
    ''' written only in the one-row case, so for zero or several rows the caller's variable keeps
    ''' its previous value.
    ''' </summary>
    Private Function GetNivelConcurrencia(ByVal iIdTipoDocumento As Integer, _
                                          ByRef sDescripcionNivelConcurrencia As String, _
                                          ByVal iIdTipoRama As Integer, _
                                          ByVal iIdioma As Integer) As Integer
        Dim dbCmd As IDbCommand
        Dim ds As DataSet
        Dim iResul As Integer = -1

        Try
            ds = New DataSet
            dbCmd = Consultas.dbCmdSelectNivelConcurrenciaTipoDocumento(iIdTipoDocumento, iIdTipoRama, iIdioma)
            ' The rows land in table Concurrencia of a fresh DataSet, which is why the checks
            ' below can read Tables(0).
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Concurrencia")

            If Not ds Is Nothing Then
                If ds.Tables.Count = 1 Then
                    If ds.Tables(0).Rows.Count = 1 Then
                        ' A DBNull level still counts as a found row: -1 is returned, yet the
                        ' description is still filled in.
                        If ds.Tables(0).Rows(0)("Nivel_Concurrencia") Is DBNull.Value Then
                            iResul = -1
                        Else
                            iResul = ds.Tables(0).Rows(0)("Nivel_Concurrencia")
                        End If
                        ' A DBNull description cannot be converted to String. It throws, and the
                        ' caller receives a LogSavedException.
                        sDescripcionNivelConcurrencia = ds.Tables(0).Rows(0)("Descripcion_Nivel_Concurrencia")
                    Else

                    End If
                Else

                End If
            Else

            End If

            Return iResul

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Obtiene los mensajes de incompatibilidad del tipo de documento
    ''' </summary>
    Public Function GetMensajesRestricciones(ByVal iIdExpediente As Integer, _
                                             ByVal iIdGrupoTematico As Integer, _
                                             ByVal iIdFase As Integer, _
                                             ByVal iIdTipoDocumento As Integer, _
                                             ByVal iIdioma As Integer) As DataSet
        ' Collects messages from one source only. The fixed relation stages 0, 1 and 2 each add a
        ' single generated warning when an expediente document of that relation matches. Only if
        ' none matches are the configured incompatibility restrictions for relation types 0 to 3
        ' scanned, and every active message of the first restriction that fires is added. The
        ' returned DataSet always holds MensajesRestricciones, possibly with no rows.
        Dim ds, dsResultado As DataSet
        Dim oTablasTipos As TablasTipos
        Dim dtResultado, dtDocumentosExpediente As DataTable
        Dim drsAux() As DataRow
        Dim drAux2() As DataRow
        Dim drMensaje() As DataRow
        Dim drFila, drFilaResultado, drFilaTipoMensaje As DataRow
        Dim sRestriccionTextoMensaje As String
        Dim sFiltro As String
        Dim sDescripcionNivelConcurrencia As String = ""
        Dim sTextoErrorConcurrencia As String = ""
        Dim iTipoRelacion As TiposRestriccionesRelaciones
        Dim iIdTipoDocumentoPrevio As Integer
        Dim iIdRestriccion As Integer
        Dim iIdTipoRama As Integer
        Dim sNombreRama As String
        Dim sNombreDocumentoMaestro As String

        Try
            ' The timer covers the whole lookup and is stopped with its label only on the
            ' successful path, just before the table is attached.
            Dim oWatch As New Generic.ServiceComponents.Stopwatch
            oWatch.Start()

            'Montamos el dataset de resultado
            dsResultado = New DataSet
            dtResultado = New DataTable("MensajesRestricciones")

            ' Texto is the only column without a DataType, so it holds strings; all the others are
            ' Int32.
            dtResultado.Columns.Add("IdMensaje", Type.GetType("System.Int32"))
            dtResultado.Columns.Add("Texto")
            dtResultado.Columns.Add("IdTipoReset", Type.GetType("System.Int32"))
            dtResultado.Columns.Add("Excluyente", Type.GetType("System.Int32"))
            dtResultado.Columns.Add("Aceptacion", Type.GetType("System.Int32"))
            dtResultado.Columns.Add("TipoRestriccion", Type.GetType("System.Int32"))
            dtResultado.Columns.Add("TipoMensaje", Type.GetType("System.Int32"))

            'Controlamos si se han informado el tipo de restriccion por el nivel de concurrencia
            Dim bNoMostrarAviso As Boolean = True

            'Obtenemos los datos necesarios
            'Leemos las tablas que necesitamos
            ds = New DataSet
            oTablasTipos = New TablasTipos
            ' Every call needs these three tables. The restriction tables are loaded later, and
            ' only when the fixed stages produce nothing.
            oTablasTipos.DameTabla(ds, "Tipos_Wizard_Documentos_Grupos_Tematicos")
            oTablasTipos.DameTabla(ds, "Tipos_TP_Ramas_Idiomas")
            oTablasTipos.DameTabla(ds, "Tipos_Documentos_Titulos_Idiomas")

            'Obtenemos el nombre la rama del documento
            sFiltro = "Id_Tipo_Grupo_Tematico = " & iIdGrupoTematico & _
                        " AND Id_Tipo_Fase = " & iIdFase & _
                        " AND Id_Tipo_Documento_Titulo = " & iIdTipoDocumento
            ' The first wizard row for this group, phase and type supplies the branch. With no
            ' such row, indexing (0) throws and the call fails with LogSavedException. The
            ' branch-name and document-name lookups below fail the same way when a translation is
            ' missing.
            iIdTipoRama = ds.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sFiltro)(0)("Id_Tipo_Rama")

            sFiltro = "Id_Tipo_Rama = " & iIdTipoRama & " AND Id_Idioma = " & iIdioma
            sNombreRama = ds.Tables("Tipos_TP_Ramas_Idiomas").Select(sFiltro)(0)("Nombre")

            'Obtenemos el nombre del documento maestro
            sFiltro = "Id_Tipo_Documento_Titulo = " & iIdTipoDocumento & _
                        " AND Id_Idioma = " & iIdioma
            sNombreDocumentoMaestro = ds.Tables("Tipos_Documentos_Titulos_Idiomas").Select(sFiltro)(0)("Nombre")


            'Obtenemos los documentos del grupo tematico en el expediente seleccionado.
            dtDocumentosExpediente = GetDocumentosExpediente(iIdExpediente, _
                                                iIdGrupoTematico, _
                                                -1, _
                                                ds, _
                                                iIdioma)


            'Obtenemos que tipo de mensaje se ha de mostrar.
            '################################################################################################################
            sTextoErrorConcurrencia = ""

            ' iNC is -1 here, so in each fixed stage a row matches by Id_Tipo_Documento_Titulo
            ' equal to the requested type, and the concurrency text passed on stays empty.
            Dim iNC As Integer = -1

            'Obtenemos los mensajes a mostrar por incompatibilidad en que caso habiendo afectado
            '##########################################################################################

            'Obtenemos los tipos de documentos que no han de existir en el expediente
            drAux2 = GetDocumentosFiltradoRelacion(dtDocumentosExpediente, 0, -1)



            ' After this loop the flag is True when no row matched, including when
            ' GetDocumentosFiltradoRelacion returned no rows. A match adds one message and
            ' resets it to False, which skips every later stage.
            For Each drFila In drAux2
                bNoMostrarAviso = False

                sTextoErrorConcurrencia = ""

                ' A row matches in one of two ways: by concurrency level when iNC is set,
                ' otherwise by being the requested document type.
                If iNC <> -1 Then
                    'Si nos han informado el tipo de documento maestro significa que esta en otro expediente
                    If drFila("NivelConcurrencia") = iNC Then
                        bNoMostrarAviso = True
                        sTextoErrorConcurrencia = drFila("DescripcionNivelConcurrencia")
                    End If
                Else
                    'Es su mismo expediente
                    If drFila("Id_Tipo_Documento_Titulo") = iIdTipoDocumento Then
                        bNoMostrarAviso = True
                    End If
                End If

                If bNoMostrarAviso Then
                    drFilaResultado = dtResultado.NewRow()


                    'Reemplazamos las variables del texto por sus valores correspondientes
                    sRestriccionTextoMensaje = GetTextoMensajeNivelConcurrencia(0, _
                                                                                iIdTipoRama, _
                                                                                sTextoErrorConcurrencia, _
                                                                                iNC, _
                                                                                sNombreRama, sNombreDocumentoMaestro, _
                                                                                iIdioma)

                    ' A generated warning gets IdMensaje -1, whereas the configured stage copies
                    ' Id_Mensaje. It also gets reset type Borrar, Excluyente 0, Aceptacion 0, and
                    ' is typed as an incompatibility advertencia.
                    drFilaResultado("IdMensaje") = -1
                    drFilaResultado("Texto") = sRestriccionTextoMensaje
                    drFilaResultado("IdTipoReset") = TiposRestriccionesReset.Borrar
                    drFilaResultado("Excluyente") = 0
                    drFilaResultado("Aceptacion") = 0
                    drFilaResultado("TipoRestriccion") = TiposRestricciones.Incompatibilidad
                    drFilaResultado("TipoMensaje") = TiposRestriccionesMensajes.Advertencia
                    dtResultado.Rows.Add(drFilaResultado)

                    ' Clearing the flag before Exit For is what prevents every later stage from
                    ' running.
                    bNoMostrarAviso = False

                    Exit For
                End If
                ' With no match, the flag is set back to True, so that if this was the last row
                ' the next stage runs.
                bNoMostrarAviso = True
            Next


            'Si no lo hemos encontrado el mensaje lo buscamos por los demas casos
            If bNoMostrarAviso Then
                'Obtenemos los tipos de documentos que no pueden coincidir en el expediente
                drAux2 = GetDocumentosFiltradoRelacion(dtDocumentosExpediente, 1, -1)

                ' Works like the relation 0 stage, with relation 1 passed both to
                ' GetDocumentosFiltradoRelacion and to the text builder.
                For Each drFila In drAux2
                    bNoMostrarAviso = False

                    sTextoErrorConcurrencia = ""

                    If iNC <> -1 Then
                        'Si nos han informado el tipo de documento maestro significa que esta en otro expediente
                        If drFila("NivelConcurrencia") = iNC Then
                            bNoMostrarAviso = True
                            sTextoErrorConcurrencia = drFila("DescripcionNivelConcurrencia")
                        End If
                    Else
                        'Es su mismo expediente
                        If drFila("Id_Tipo_Documento_Titulo") = iIdTipoDocumento Then
                            bNoMostrarAviso = True
                        End If
                    End If

                    If bNoMostrarAviso Then
                        drFilaResultado = dtResultado.NewRow()


                        'Reemplazamos las variables del texto por sus valores correspondientes
                        sRestriccionTextoMensaje = GetTextoMensajeNivelConcurrencia(1, _
                                                                                    iIdTipoRama, _
                                                                                    sTextoErrorConcurrencia, _
                                                                                    iNC, _
                                                                                    sNombreRama, sNombreDocumentoMaestro, _
                                                                                    iIdioma)

                        drFilaResultado("IdMensaje") = -1
                        drFilaResultado("Texto") = sRestriccionTextoMensaje
                        drFilaResultado("IdTipoReset") = TiposRestriccionesReset.Borrar
                        drFilaResultado("Excluyente") = 0
                        drFilaResultado("Aceptacion") = 0
                        drFilaResultado("TipoRestriccion") = TiposRestricciones.Incompatibilidad
                        drFilaResultado("TipoMensaje") = TiposRestriccionesMensajes.Advertencia
                        dtResultado.Rows.Add(drFilaResultado)

                        ' False here skips the relation 2 stage and the configured restrictions.
                        bNoMostrarAviso = False

                        Exit For
                    End If
                    bNoMostrarAviso = True
                Next
            End If

            'Obtenemos los tipos de documentos que no pueden coincidir en el expediente
            If bNoMostrarAviso Then

                ' Reached only when relations 0 and 1 both returned no matching rows.
                drAux2 = GetDocumentosFiltradoRelacion(dtDocumentosExpediente, 2, -1)

                ' Works like the earlier stages, with relation 2 passed to both calls.
                For Each drFila In drAux2
                    bNoMostrarAviso = False

                    sTextoErrorConcurrencia = ""

                    If iNC <> -1 Then
                        'Si nos han informado el tipo de documento maestro significa que esta en otro expediente
                        If drFila("NivelConcurrencia") = iNC Then
                            bNoMostrarAviso = True
                            sTextoErrorConcurrencia = drFila("DescripcionNivelConcurrencia")
                        End If
                    Else
                        'Es su mismo expediente
                        If drFila("Id_Tipo_Documento_Titulo") = iIdTipoDocumento Then
                            bNoMostrarAviso = True
                        End If
                    End If

                    If bNoMostrarAviso Then
                        drFilaResultado = dtResultado.NewRow()


                        'Reemplazamos las variables del texto por sus valores correspondientes
                        sRestriccionTextoMensaje = GetTextoMensajeNivelConcurrencia(2, _
                                                                                    iIdTipoRama, _
                                                                                    sTextoErrorConcurrencia, _
                                                                                    iNC, _
                                                                                    sNombreRama, sNombreDocumentoMaestro, _
                                                                                    iIdioma)

                        drFilaResultado("IdMensaje") = -1
                        drFilaResultado("Texto") = sRestriccionTextoMensaje
                        drFilaResultado("IdTipoReset") = TiposRestriccionesReset.Borrar
                        drFilaResultado("Excluyente") = 0
                        drFilaResultado("Aceptacion") = 0
                        drFilaResultado("TipoRestriccion") = TiposRestricciones.Incompatibilidad
                        drFilaResultado("TipoMensaje") = TiposRestriccionesMensajes.Advertencia
                        dtResultado.Rows.Add(drFilaResultado)

                        ' False here skips the configured restriction scan.
                        bNoMostrarAviso = False

                        Exit For
                    End If
                    bNoMostrarAviso = True
                Next
            End If

            'Si no lo hemos encontrado el mensaje lo buscamos por los demas casos
            If bNoMostrarAviso Then
                ' These tables are read only when relations 0, 1 and 2 all returned no
                ' matching case-file rows.
                oTablasTipos.DameTabla(ds, "Tipos_Wizard_Documentos_Restricciones")
                oTablasTipos.DameTabla(ds, "Tipos_Wizard_Restricciones_Mensajes")
                oTablasTipos.DameTabla(ds, "Tipos_Wizard_Restricciones_Mensajes_Idiomas")

                ' This flag is set once a restriction has added its messages, and it ends the
                ' relation loop after the inner loop exits.
                Dim bMensajeMostrado As Boolean = False

                ' Relation types are tried in ascending order, so a firing restriction on a lower
                ' relation type prevents any messages from higher ones.
                For iTipoRelacion = 0 To 3
                    'Cogemos las restricciones que afectan desde el punto de vista de la relacion a nuestro tipo de documento
                    sFiltro = "Id_Tipo_Documento = " & iIdTipoDocumento & _
                                " AND Id_Tipo_Relacion = " & iTipoRelacion & _
                                " AND Fecha_Final IS NULL AND Id_Tipo_Restriccion = " & TiposRestricciones.Incompatibilidad


                    drsAux = ds.Tables("Tipos_Wizard_Documentos_Restricciones").Select(sFiltro)

                    For Each drFila In drsAux
                        ' Id_Tipo_Documento_Previo narrows the expediente documents checked for
                        ' this restriction.
                        iIdTipoDocumentoPrevio = drFila("Id_Tipo_Documento_Previo")
                        iIdRestriccion = drFila("Id_Restriccion")

                        'Obtenemos los tipos de documentos que no pueden coincidir en el expediente
                        drAux2 = GetDocumentosFiltradoRelacion(dtDocumentosExpediente, iTipoRelacion, iIdTipoDocumentoPrevio)

                        ' Precedencia 0 fires when the expediente has no such document under this
                        ' relation, and 1 fires when it has at least one; any other value never
                        ' fires. Example: two matching documents fire a Precedencia 1 restriction
                        ' but not a Precedencia 0 one.
                        If (drFila("Precedencia") = 0 AndAlso drAux2.Length = 0) Or _
                           (drFila("Precedencia") = 1 AndAlso drAux2.Length > 0) Then

                            'Obtenemos los mensajes
                            sFiltro = "Id_Restriccion = " & iIdRestriccion & _
                                            " AND Fecha_Final IS NULL"
                            ' A firing restriction with no active message adds nothing, and the
                            ' scan continues with the next restriction.
                            drMensaje = ds.Tables("Tipos_Wizard_Restricciones_Mensajes").Select(sFiltro)

                            Select Case drMensaje.Length
                                Case 0

                                Case Else
                                    ' Each active message of the restriction becomes one row,
                                    ' carrying its own reset type, Excluyente, Aceptacion and
                                    ' Id_Tipo_Mensaje.
                                    For Each drFilaTipoMensaje In drMensaje
                                        drFilaResultado = dtResultado.NewRow()
                                        drFilaResultado("IdMensaje") = drFilaTipoMensaje("Id_Mensaje")
                                        'Obtenemos el texto traducido
                                        sFiltro = "Id_Mensaje = " & drFilaTipoMensaje("Id_Mensaje") & _
                                                    " AND Id_Idioma = " & iIdioma
                                        ' The first translation in the requested language is used,
                                        ' and a missing one throws at (0).
                                        drFilaResultado("Texto") = ds.Tables("Tipos_Wizard_Restricciones_Mensajes_Idiomas").Select(sFiltro)(0)("Nombre")
                                        drFilaResultado("IdTipoReset") = drFilaTipoMensaje("Id_Tipo_Reset")
                                        drFilaResultado("Excluyente") = drFilaTipoMensaje("Excluyente")
                                        drFilaResultado("Aceptacion") = drFilaTipoMensaje("Aceptacion")
                                        drFilaResultado("TipoRestriccion") = TiposRestricciones.Incompatibilidad
                                        drFilaResultado("TipoMensaje") = drFilaTipoMensaje("Id_Tipo_Mensaje")
                                        dtResultado.Rows.Add(drFilaResultado)
                                    Next

                                    bMensajeMostrado = True

                                    ' Select Case is not a loop, so this Exit For leaves the
                                    ' restriction loop; bMensajeMostrado then ends the relation
                                    ' loop.
                                    Exit For

                            End Select

                        End If
                    Next
                    If bMensajeMostrado Then
                        Exit For
                    End If
                Next
            End If
            oWatch.Stop("Obtencion de mensajes de restriccion")

            ' The table is attached even when no stage produced a message.
            dsResultado.Tables.Add(dtResultado)

            Return dsResultado

        Catch ex As Generic.Log.LogSavedException
            ' This exception has already been logged and is rethrown without being logged again.
            Throw ex

        Catch ex As Exception
            ' Other failures, such as a missing lookup row, are logged here and replaced by a new
            ' LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ds = Nothing
            oTablasTipos = Nothing

            dtResultado = Nothing

        End Try
    End Function

End Class
