' Decides whether a document's files carry the signatures their folders require, and rolls file
' counts and signature status up a folder tree held in DataTables for the web service.
' WebCeCompletarTablaDeEstructurasDocumentalesYObtenerTablasDeArchivos is the entry point: it
' first adjusts folder attributes for the document's situation, then fetches the file tables, then
' fills the per-folder fields. The folder fields are filled bottom-up: level-2 folders from their
' files, then level-1 folders, then level-1 folders that take no files directly from their
' subfolders, and finally a visual state from the count and signature flag. All methods share the
' same error pattern: a LogSavedException passes through unchanged, and any other exception is
' logged once and replaced by a new LogSavedException, so callers never log twice.
Imports System.IO
Imports System.Web
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports System.Xml
Imports SolteVan.ComponentesDeServidor.Constantes

''' --------------------------------------------------------------------------------------------------------------------------
''' <include path='docs/class[@name="EstructuraDocumentalBBDD"]/remarks/*' file='Documentacion/RegistroDocumental.xml'/>
''' --------------------------------------------------------------------------------------------------------------------------    
''' <include path='docs/class[@name="EstructuraDocumentalBBDD"]/example/*' file='Documentacion/RegistroDocumental.xml'/>
''' --------------------------------------------------------------------------------------------------------------------------
Partial Friend Class EstructuraDocumentalBBDD

#Region "Miembros"

    ''' <summary>
    ''' Returns True when the file's signatures meet what its folder requires. The functions come
    ''' from dtFuncionesCarpeta, the people who must sign come from every table in dSetAgentes, and
    ''' the signatures found on the file come from dtFirmasArchivo. A folder group of 0 skips every
    ''' check and returns True.
    ''' </summary>
    Private Function ComprobarFirmaRequeridaCompletaArchivo _
                        (ByVal dtFuncionesCarpeta As DataTable,
                         ByVal dSetAgentes As DataSet,
                         ByVal dtFirmasArchivo As DataTable,
                         ByVal iIdDocumentacion As Integer,
                         ByVal iIdGrupoDocumental As Integer,
                         ByVal iTipoVisadoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite,
                         ByVal bEsDocumentoModificado As Boolean,
                         ByVal bDirectorioPermiteArchivosNoFirmados As Boolean,
                         ByVal bDirectorioRequiereFirmaTortafen As Boolean) As Boolean
        Try
            ' Starts as True, so a folder with no functions of Firma 2 or more passes unless the
            ' Tortafen check below fails.
            Dim bFirmaRequeridaCompleta As Boolean = True

            ' A folder that accepts unsigned files needs no check unless the Tortafen
            ' signature is also required.
            If bDirectorioPermiteArchivosNoFirmados And Not bDirectorioRequiereFirmaTortafen Then Return True
            If Not iIdGrupoDocumental = 0 Then
                ' With signatures required, a file with no signature rows fails at once, before
                ' any function is looked at.
                If dtFirmasArchivo Is Nothing OrElse dtFirmasArchivo.Rows.Count = 0 Then Return False


                Dim drFunciones As DataRow()

                ' Only folder functions whose Firma value is 2 or more take part in the check.
                drFunciones = dtFuncionesCarpeta.Select("Firma >= " & 2)

                For iiFunCarp = 0 To drFunciones.Length - 1

                    Dim drFuncionCarpeta As DataRow = drFunciones(iiFunCarp)
                    Dim iIdFunCarp As Integer = drFuncionCarpeta("Id_Funcion")
                    Dim bCondicionFirmaFuncCarpCumplida As Boolean = True
                    ' Stays False unless at least one agent marked to sign holds this function, in
                    ' any table of the set.
                    Dim bExistenFirmasRQEnColegio As Boolean = False

                    For Each dTable As DataTable In dSetAgentes.Tables

                        For Each drAgente As DataRow In dTable.Rows

                            If Not (drAgente("firma") Is DBNull.Value) AndAlso drAgente("firma") = 1 Then

                                Dim iIdColegiadoAgente As Integer = drAgente("Id_Entidad")
                                ' Ids_Funciones is a comma-separated list, and spaces are removed
                                ' so that "3, 7" still matches function 7.
                                Dim sIdsFunciones As String = drAgente("Ids_Funciones").ToString.Replace(" ", "")
                                Dim sNifColegiado As String = drAgente("nif")

                                ' Example: for function 7 and a list "3,7", IndexOf finds "7" and
                                ' the agent must have signed; for "17" alone there is no match,
                                ' because whole items are compared and not substrings.
                                If Not (Array.IndexOf(sIdsFunciones.Split(","), CStr(iIdFunCarp)) = -1) Then

                                    bExistenFirmasRQEnColegio = True

                                    ' A matching signature must carry a non-empty NIF equal to the
                                    ' agent's and a certifying authority that is non-empty and
                                    ' differs from Nombre. It must also come from a certifying
                                    ' entity other than 6, and it must not have expired.
                                    Dim sCondicionSelect As String = "Nif<>'' and Autoridad_certificadora<>'' and Autoridad_certificadora<>Nombre And Nif = '" & sNifColegiado & "' and id_entidad_certificadora<>6  "
                                    ' The current time is put into the filter as text in the
                                    ' current culture's format, so the expiry comparison depends
                                    ' on how the column parses that text.
                                    sCondicionSelect = sCondicionSelect & " and fecha_fin_validez_certificado>='" & Now.ToString & "'"
                                    If dtFirmasArchivo.Select(sCondicionSelect).Length = 0 Then
                                        bCondicionFirmaFuncCarpCumplida = False
                                        ' One agent without a valid signature is enough to fail
                                        ' the function, so the remaining rows of this table are
                                        ' skipped.
                                        Exit For
                                    End If

                                End If

                            End If

                        Next

                        ' Once the function has failed, the other agent tables are skipped when
                        ' the function is mandatory; when it is not mandatory the loop goes on,
                        ' but the flag stays False.
                        If Not bCondicionFirmaFuncCarpCumplida AndAlso bExistenFirmasRQEnColegio Then
                            bCondicionFirmaFuncCarpCumplida = False
                            If drFuncionCarpeta("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then Exit For
                        End If
                    Next

                    ' If no agent holds the function, nobody could sign for it. A mandatory
                    ' function then fails the whole file at once.
                    If Not bExistenFirmasRQEnColegio Then
                        bCondicionFirmaFuncCarpCumplida = False
                        If drFuncionCarpeta("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                            bFirmaRequeridaCompleta = False
                            Exit For
                        End If
                    End If

                    ' This also covers a non-mandatory function with no agents, which still sets
                    ' the result to False here without stopping the loop.
                    If Not bCondicionFirmaFuncCarpCumplida Then
                        bFirmaRequeridaCompleta = False
                        If drFuncionCarpeta("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                            Exit For
                        End If
                    End If

                    ' A satisfied function of type FirmaRQEnColegioO1Colegiado is enough on its
                    ' own: it sets the result back to True, even after earlier failures of other
                    ' types, and ends the function loop.
                    If bCondicionFirmaFuncCarpCumplida Then
                        If drFuncionCarpeta("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaRQEnColegioO1Colegiado Then
                            bFirmaRequeridaCompleta = True
                            Exit For
                        End If
                    End If

                Next

                ' The Tortafen signature is checked after the function loop. It can only turn
                ' the result to False, never to True.
                If bDirectorioRequiereFirmaTortafen Then
                    Dim sCondicionSelect As String
                    ' With TORNERA set, the college's signature is looked up by the NIF found in
                    ' the file, and the certifying authority code must be SinValidar; otherwise
                    ' the Nif column alone is matched.
                    If TORNERA Then sCondicionSelect = "NifEnARchivo='" & NIF_COLEXIO & "' And Ca=" & TiposCodigoAutoridadCertificadora.SinValidar Else sCondicionSelect = "Nif='" & NIF_COLEXIO & "'"

                    If dtFirmasArchivo.Select(sCondicionSelect).Length = 0 Then
                        bFirmaRequeridaCompleta = False
                    End If
                End If

            End If

            Return bFirmaRequeridaCompleta
        Catch expLog As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown as it is.
            Throw expLog
        Catch ex As Exception
            ' Any other error is logged here and turned into a LogSavedException, so callers
            ' higher up do not log it again.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

#Region " Gestión de carpetas y archivos relacionados con ellas para la WS."

    ''' <summary>
    ''' Builds a table of the functions that apply to one folder group and documentation, with one
    ''' row per Id_Funcion. Its Nombre and Codigo are copied from the colleges' function table.
    ''' </summary>
    Private Function GetFuncionesCarpeta _
                        (ByVal dTableTiposGruposDocumentalesDocumentacionFunciones As DataTable,
                         ByVal dTableDocumentosFuncionesColegiados As DataTable,
                         ByVal iIdGrupoDocumental As Integer,
                         ByVal iIdDocumentacion As Integer,
                         ByVal bModificado As Boolean) As DataTable
        Try
            ' Starts as Nothing, so the check below always builds a new table.
            Dim dTableFunciones As DataTable = Nothing

            If dTableFunciones Is Nothing Then
                dTableFunciones = New DataTable("Funciones")

                ' The columns are added without a type, so every value is stored as a String.
                dTableFunciones.Columns.Add("Id_Funcion")
                dTableFunciones.Columns.Add("Firma")
                dTableFunciones.Columns.Add("Nombre")
                dTableFunciones.Columns.Add("Codigo")
            End If

            Dim sFiltro As String
            Dim drFunciones As DataRow()
            Dim drFuncionCarpeta As DataRow
            Dim drFuncion As DataRow
            Dim iIdFuncion As Integer

            ' Only rows with no Fecha_final count as current.
            sFiltro = "Id_Grupo_Documental = " & iIdGrupoDocumental & " And Id_Documentacion = " & iIdDocumentacion & _
                  " And Fecha_final Is null "
            ' For a document that is not a modification, rules flagged for modified documents
            ' (aplicacion_modificados other than 0) are left out; a modified document keeps all
            ' the rules.
            If Not bModificado Then sFiltro = sFiltro & " And aplicacion_modificados = 0"
            drFunciones = dTableTiposGruposDocumentalesDocumentacionFunciones.Select(sFiltro)

            For Each drFuncionCarpeta In drFunciones

                sFiltro = "Id_Funcion = " & drFuncionCarpeta("Id_Funcion")
                ' Duplicate rules for the same function are skipped, so the Firma value of the
                ' first row returned by Select is the one kept.
                If dTableFunciones.Select(sFiltro).Length = 0 Then

                    drFuncion = dTableFunciones.NewRow
                    iIdFuncion = drFuncionCarpeta("Id_Funcion")

                    drFuncion("Id_Funcion") = iIdFuncion
                    drFuncion("Firma") = drFuncionCarpeta("Firma")
                    ' Takes the first row for the function; a function missing from
                    ' dTableDocumentosFuncionesColegiados makes (0) throw, and the error comes out
                    ' as a LogSavedException.
                    drFuncion("Nombre") = dTableDocumentosFuncionesColegiados.Select("Id_Funcion = " & iIdFuncion)(0)("Nombre")
                    drFuncion("Codigo") = dTableDocumentosFuncionesColegiados.Select("Id_Funcion = " & iIdFuncion)(0)("Codigo")
                    dTableFunciones.Rows.Add(drFuncion)
                End If

            Next

            Return dTableFunciones
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' In a Colegiacion procedure under TORNERA, keeps only the folder functions held by the
    ''' colleges' members that AdminSeguridad reports as owners. dtFunciones is ByRef because the
    ''' caller's table may be replaced.
    ''' </summary>
    Private Sub GetFuncionesCarpetaExcepciones _
                (ByRef dtFunciones As DataTable,
                 ByVal dtColegiados As DataTable,
                 ByVal TipoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite)

        Try
            If TipoTramite = ComponentesDeServidor.Constantes.tiposTramite.Colegiacion Then
                Dim asSeg As New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad
                Dim drColegiado As DataRow, drColegiadosExcepciones() As DataRow
                Dim sFunciones As String = ""
                Dim dTableFuncionesTemp As DataTable, drFuncion As DataRow
                ' Gathers the function lists of owner members into one comma-separated string, for
                ' example "3,7," then "3,7,9,", with a trailing comma.
                For Each drColegiado In dtColegiados.Rows
                    If TORNERA AndAlso asSeg.EsPropietario(drColegiado("id_entidad")) Then
                        ' Only the first row for the entity is read, so an entity listed twice
                        ' adds its first row's list twice; the repeated ids do not change the
                        ' later match.
                        drColegiadosExcepciones = dtColegiados.Select("id_entidad=" & drColegiado("id_entidad"))
                        If drColegiadosExcepciones.Length > 0 Then
                            sFunciones &= drColegiadosExcepciones(0)("ids_funciones") & ","
                        End If
                    End If
                Next

                ' Nothing is filtered when no owner was found or there are no functions, so the
                ' table stays as it was.
                If sFunciones <> "" And dtFunciones.Rows.Count > 0 Then

                    ' Loops over a copy, because rows are deleted from dtFunciones during the
                    ' loop; the copy also keeps the full set of functions.
                    dTableFuncionesTemp = dtFunciones.Copy
                    For Each drFuncion In dTableFuncionesTemp.Rows
                        ' Spaces are removed from the list and the id is trimmed, so both sides
                        ' are compared as clean strings.
                        If Array.IndexOf(sFunciones.Replace(" ", "").Split(","), CStr(drFuncion("id_funcion")).Trim) = -1 Then
                            dtFunciones.Select("id_funcion=" & drFuncion("id_funcion"))(0).Delete()
                        End If
                    Next
                    If dtFunciones.Rows.Count > 0 Then
                        ' AcceptChanges removes the rows marked Deleted for good.
                        dtFunciones.AcceptChanges()
                    Else
                        ' Hands the caller a copy of the full table as it was before the
                        ' deletions.
                        dtFunciones = dTableFuncionesTemp.Copy
                    End If

                End If
            End If

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Fills Numero_Archivos_Carpeta and Requisitos_Firma_Completos on the folder rows of
    ''' dTableEstructurasHijas, and on the first row of dTableEstructura when one is given. The
    ''' Requisitos_Firma_Completos column must already exist in both tables.
    ''' </summary>
    Private Sub WebCeComprobarFirmaRequeridaYNumeroArchivosDeCarpetas _
                    (ByVal iIdExpediente As Integer,
                     ByVal iIdTrabajo As Integer,
                     ByRef dTableEstructurasHijas As DataTable,
                     ByRef dTableEstructura As DataTable)
        Dim drowEstructuraHija As DataRow
        Dim drowEstructuraPadre As DataRow
        Dim sFiltroEstructurasHijas As String = ""
        Dim sFiltroEstructurasPadres As String = ""
        Dim dSetAgentes As New DataSet
        Dim bRequisitosFirmadosCompletos As Boolean = False
        Try
            If Not dTableEstructurasHijas.Columns.Contains("Numero_Archivos_Carpeta") Then dTableEstructurasHijas.Columns.Add("Numero_Archivos_Carpeta", Type.GetType("System.Int32"))

            ' Level-2 folders are filled first, because the level-1 roll-up below reads their
            ' results.
            If dTableEstructurasHijas.Rows.Count > 0 Then

                Dim drowEstructurasPadres() As DataRow = dTableEstructurasHijas.Select("nivel_documentacion=2 And (id_tipo_estructura=" & TiposEstructuras.Directorio & " Or id_tipo_estructura = " & TiposEstructuras.DirectorioBasico & ")")
                For Each drowEstructuraHija In drowEstructurasPadres
                    sFiltroEstructurasHijas = "id_estructura_padre=" & drowEstructuraHija("id_estructura").ToString
                    RellenaCamposNumeroArchivosRequisitosFirmaCompletos(drowEstructuraHija, dTableEstructurasHijas, sFiltroEstructurasHijas)
                Next

                ' Each level-1 folder gets the count and signature flag of the files placed
                ' directly in it.
                drowEstructurasPadres = dTableEstructurasHijas.Select("nivel_documentacion=1  And (id_tipo_estructura=" & TiposEstructuras.Directorio & " Or id_tipo_estructura = " & TiposEstructuras.DirectorioBasico & ")")
                For Each drowEstructuraPadre In drowEstructurasPadres
                    sFiltroEstructurasPadres = "id_estructura_padre=" & drowEstructuraPadre("id_estructura").ToString
                    RellenaCamposNumeroArchivosRequisitosFirmaCompletos(drowEstructuraPadre, dTableEstructurasHijas, sFiltroEstructurasPadres)
                Next

                ' Level-1 folders that take no files of their own are then recounted from their
                ' direct subfolders, which overwrites the values set just above when they have
                ' subfolders.
                drowEstructurasPadres = dTableEstructurasHijas.Select("nivel_documentacion=1 And Permite_Anexar_Archivos = 0 And (id_tipo_estructura=" & TiposEstructuras.Directorio & " Or id_tipo_estructura = " & TiposEstructuras.DirectorioBasico & ")")

                Dim iNumeroArchivosCarpetaPadre As Integer
                Dim bTieneHijos As Boolean
                For Each drowEstructuraPadre In drowEstructurasPadres
                    iNumeroArchivosCarpetaPadre = 0
                    bTieneHijos = False
                    bRequisitosFirmadosCompletos = True
                    ' Example: subfolders with 3 files (flag 1) and 2 files (flag 0) give the
                    ' parent 5 files and a flag of 0; a subfolder with no files cannot clear the
                    ' flag.
                    For Each drowEstructuraHija In dTableEstructurasHijas.Select("id_estructura_padre=" & drowEstructuraPadre("id_estructura") & " And (id_tipo_estructura=" & TiposEstructuras.Directorio & " Or id_tipo_estructura = " & TiposEstructuras.DirectorioBasico & ")")
                        iNumeroArchivosCarpetaPadre = iNumeroArchivosCarpetaPadre + drowEstructuraHija("Numero_Archivos_Carpeta")
                        If drowEstructuraHija("Numero_Archivos_Carpeta") > 0 AndAlso drowEstructuraHija("Requisitos_Firma_Completos") = 0 Then bRequisitosFirmadosCompletos = False
                        bTieneHijos = True
                    Next
                    ' With no subfolders, the parent keeps the count from its own files; with
                    ' subfolders that hold no files, the parent's count becomes 0.
                    If bTieneHijos Then drowEstructuraPadre("Numero_Archivos_Carpeta") = iNumeroArchivosCarpetaPadre
                    ' The flag is written only when there are files, so an empty folder keeps its
                    ' previous value.
                    If iNumeroArchivosCarpetaPadre > 0 Then drowEstructuraPadre("Requisitos_Firma_Completos") = IIf(bRequisitosFirmadosCompletos, 1, 0)
                Next

            End If

            If Not dTableEstructura Is Nothing AndAlso dTableEstructura.Rows.Count > 0 Then
                If Not dTableEstructura.Columns.Contains("Numero_Archivos_Carpeta") Then
                    dTableEstructura.Columns.Add("Numero_Archivos_Carpeta", Type.GetType("System.Int32"))
                End If
                ' The parent row's count includes every file row in the child table, whatever its
                ' depth.
                dTableEstructura.Rows(0)("Numero_Archivos_Carpeta") = dTableEstructurasHijas.Select("id_tipo_estructura=" & TiposEstructuras.Archivo).Length
                If dTableEstructura.Rows(0)("Numero_Archivos_Carpeta") > 0 Then
                    ' Any row with a flag of 0, whether a file or a folder, marks the parent as
                    ' incomplete.
                    dTableEstructura.Rows(0)("Requisitos_Firma_Completos") = IIf(dTableEstructurasHijas.Select("requisitos_firma_completos=0").Length > 0, 0, 1)
                End If
            End If
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Sets Estado_Visual on folder rows from their file count and signature flag; file rows are
    ''' not touched.
    ''' </summary>
    Private Sub WebCeCompletarCampoDeEstructurasEstadoVisual(ByRef dTableEstructuras As DataTable)
        Dim drowEstructura As DataRow
        Try
            If Not dTableEstructuras.Columns.Contains("Estado_Visual") Then dTableEstructuras.Columns.Add("Estado_Visual", Type.GetType("System.Byte"))

            For Each drowEstructura In dTableEstructuras.Rows
                If drowEstructura("id_tipo_estructura") = TiposEstructuras.Directorio Or drowEstructura("id_tipo_estructura") = TiposEstructuras.DirectorioBasico Then
                    ' A missing count is turned into 0, so later readers of
                    ' Numero_Archivos_Carpeta see a number for every folder.
                    If drowEstructura("Numero_Archivos_Carpeta") Is DBNull.Value OrElse drowEstructura("Numero_Archivos_Carpeta") = 0 Then
                        drowEstructura("Numero_Archivos_Carpeta") = 0
                        drowEstructura("Estado_Visual") = ComponentesDeServidor.Constantes.TiposEstadoVisualEstructura.VacioOSinArchivos
                    Else
                        ' Only flags of 1 and 0 are mapped; any other value leaves Estado_Visual
                        ' as it was.
                        If drowEstructura("Requisitos_Firma_Completos") = 1 Then drowEstructura("Estado_Visual") = ComponentesDeServidor.Constantes.TiposEstadoVisualEstructura.NormalOConMenosDe20Archivos
                        If drowEstructura("Requisitos_Firma_Completos") = 0 Then drowEstructura("Estado_Visual") = ComponentesDeServidor.Constantes.TiposEstadoVisualEstructura.FirmasRestantes
                    End If
                End If
            Next
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets a folder row's file count from the rows that pass sFiltro and are files. Its signature
    ''' flag becomes 0 if any of those files has a flag of 0, and 1 otherwise.
    ''' </summary>
    Private Sub RellenaCamposNumeroArchivosRequisitosFirmaCompletos(ByRef drowEstructura As DataRow, ByVal dTableEstructuras As DataTable, ByVal sFiltro As String)
        Try
            ' sFiltro is ByVal, so adding the file-type condition does not change the caller's
            ' string.
            sFiltro &= " And id_tipo_estructura=" & TiposEstructuras.Archivo
            drowEstructura("Numero_Archivos_Carpeta") = dTableEstructuras.Select(sFiltro & " and id_tipo_estructura=" & TiposEstructuras.Archivo).Length
            ' Example: 4 files, one with a flag of 0, give a count of 4 and a flag of 0; with no
            ' files the count is 0 and the flag is left alone.
            If drowEstructura("Numero_Archivos_Carpeta") > 0 Then
                drowEstructura("Requisitos_Firma_Completos") = IIf(dTableEstructuras.Select(sFiltro & " And requisitos_firma_completos=0").Length > 0, 0, 1)
            End If
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Changes folder attributes in place before files are read. Historical mode or a complete send
    ''' closes folders to new, required and unsigned files, and a Colegiacion procedure or a
    ''' modified document makes no file required.
    ''' </summary>
    Private Sub WebCeConfigurarAtributosEstructuraCarpetaSegunTipoTrabajo _
                    (ByRef dTableEstructuras As DataTable,
                     ByVal bModohistorico As Boolean,
                     ByVal bEnvioCompleto As Boolean,
                     ByVal iTipoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite,
                     ByVal bEsModificado As Boolean)
        Dim drowEstructura As DataRow
        Try
            ' This rule runs first; the second rule only clears archivo_requerido again, so
            ' running both does not conflict.
            If bModohistorico OrElse bEnvioCompleto Then
                For Each drowEstructura In dTableEstructuras.Rows
                    If drowEstructura("id_tipo_estructura") = TiposEstructuras.Directorio Or drowEstructura("id_tipo_estructura") = TiposEstructuras.DirectorioBasico Then
                        drowEstructura("permite_anexar_archivos") = 0
                        drowEstructura("archivo_requerido") = 0
                        drowEstructura("Permitir_Archivos_No_Firmados") = 0
                    End If
                Next
            End If

            If iTipoTramite = ComponentesDeServidor.Constantes.tiposTramite.Colegiacion OrElse bEsModificado Then
                For Each drowEstructura In dTableEstructuras.Rows
                    If drowEstructura("id_tipo_estructura") = TiposEstructuras.Directorio Or drowEstructura("id_tipo_estructura") = TiposEstructuras.DirectorioBasico Then
                        drowEstructura("archivo_requerido") = 0
                    End If
                Next
            End If
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Prepares dTableEstructuras for display and returns the file tables. Unless only files are
    ''' wanted, the folder counts, signature flags and visual states are computed as well.
    ''' </summary>
    Private Function WebCeCompletarTablaDeEstructurasDocumentalesYObtenerTablasDeArchivos _
                        (ByVal iIdExpediente As Integer,
                        ByVal iIdDocumento As Integer,
                        ByVal iIdEstructura As Integer,
                        ByRef dTableEstructuras As DataTable,
                        ByVal bModoHistorico As Boolean,
                        ByVal bModoRecursivo As Boolean,
                        ByVal bSoloArchivos As Boolean,
                        ByVal bAnexarDetalleArchivo As Boolean,
                        ByVal iIdioma As Byte,
                        Optional ByVal bIncluirRutaCarpetaCompleta As Boolean = False) As DataSet
        Dim oDoc As New Documento
        Dim dTableArchivos As DataSet

        Try
            ' The complete-send flag, the procedure type and the modification state are read from
            ' the document. Folder attributes are then adjusted first, so the tables passed on
            ' already hold the changed values.
            WebCeConfigurarAtributosEstructuraCarpetaSegunTipoTrabajo(dTableEstructuras, _
                                                                     bModoHistorico, _
                                                                     oDoc.DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "enviocompleto"), _
                                                                     oDoc.DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "id_visado_tramite"), _
                                                                     oDoc.bEsDocumentoModificado(Nothing, iIdExpediente, iIdDocumento))
            dTableArchivos = WebCeGetArchivosDeEstructuras(iIdExpediente, iIdDocumento, dTableEstructuras, bAnexarDetalleArchivo, iIdioma, bIncluirRutaCarpetaCompleta)

            If Not bSoloArchivos Then
                WebCeCompletarCamposDeEstructurasCarpetasCalculadosAPartirDeSusArchivos(iIdExpediente, iIdDocumento, iIdEstructura, dTableEstructuras, bModoRecursivo, iIdioma)

            Else
                ' With bSoloArchivos set, the caller's table is replaced by a copy that keeps only
                ' rows whose id_tipo_estructura is 4, and the folder fields are not computed.
                Dim tableView As New DataView(dTableEstructuras)
                tableView.RowFilter = "id_tipo_estructura=4"
                dTableEstructuras = New DataTable
                dTableEstructuras = tableView.ToTable.Copy
            End If

            Return dTableArchivos

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Adds the count and visual-state columns if missing, computes folder counts and signature
    ''' flags, then sets the visual state on dTableEstructuras.
    ''' </summary>
    Private Sub WebCeCompletarCamposDeEstructurasCarpetasCalculadosAPartirDeSusArchivos _
                    (ByVal iIdExpediente As Integer,
                     ByVal iIdDocumento As Integer,
                     ByVal iIdEstructura As Integer,
                     ByRef dTableEstructuras As DataTable,
                     ByVal bdTableDeEstructurasHijas As Boolean,
                     ByVal iIdioma As Byte)
        Dim dTableArchivosEstructura As DataTable
        Try
            If Not dTableEstructuras.Columns.Contains("Numero_Archivos_Carpeta") Then dTableEstructuras.Columns.Add("Numero_Archivos_Carpeta", Type.GetType("System.Int32"))
            If Not dTableEstructuras.Columns.Contains("Estado_Visual") Then dTableEstructuras.Columns.Add("Estado_Visual", Type.GetType("System.Byte"))

            ' When the table already holds the child structures, it is computed in place with no
            ' parent row to fill.
            If bdTableDeEstructurasHijas Then
                WebCeComprobarFirmaRequeridaYNumeroArchivosDeCarpetas(iIdExpediente, iIdDocumento, dTableEstructuras, Nothing)
            Else
                ' Otherwise the children of iIdEstructura are loaded separately, and their totals
                ' are written to the first row of dTableEstructuras.
                dTableArchivosEstructura = WebCeObtenerEstructurasHijasConInfoCarpetaDe(iIdEstructura, False)
                If dTableArchivosEstructura.Rows.Count > 0 Then
                    ' The returned DataSet is discarded; only the call's effect on
                    ' dTableArchivosEstructura is used.
                    WebCeGetArchivosDeEstructuras(iIdExpediente, iIdDocumento, dTableArchivosEstructura, False, iIdioma, False)
                    WebCeComprobarFirmaRequeridaYNumeroArchivosDeCarpetas(iIdExpediente, iIdDocumento, dTableArchivosEstructura, dTableEstructuras)
                End If
            End If
            ' Runs in both cases; a structure with no children keeps a null count, which is shown
            ' as empty.
            WebCeCompletarCampoDeEstructurasEstadoVisual(dTableEstructuras)
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

End Class
