Imports System.IO
Imports Generic.ServiceComponents
Imports Generic.DAL
Imports Generic.Log
Imports Generic.Common

Imports WinControls.ListView
Imports System.Data.SqlClient
Imports SolteVan.EvlaRex.Seguridad

Imports SolteVan.ComponentesDeServidor.Entidades

Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Data

Partial Public Class FormEstructuraDocumentalCode


#Region "Subs Functions Privados"


    ''' <summary>
    ''' Result for file node oNodo: True when its parent folder needs no check, when no folder
    ''' functions apply, or when the function rules below are met; False when functions apply but
    ''' the file has no stored signatures or the rules fail. Documents not on the new model are
    ''' judged by bFicheroFirmadoPorTodos instead.
    ''' </summary>
    Private Function ComprobarFirmaRequeridaCompletaArchivo(ByVal oNodo As TreeNode) As Boolean
        Try
            Dim oArchivo As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Dim oNodoDocumento As TreeNode
            Dim dSetAgentes As New DataSet

            Dim idEntidad As Integer
            Dim nuevoModelo As Boolean = False
            Dim bFirmasValidas As Boolean = True
            Dim CA As Integer
            Dim strTmp As String
            Dim fechaEntrada As DateTime
            Dim strJoinMiembros As String
            Dim sNombreObjetoArchivo As String

            ' A folder that permits unsigned files and does not ask for the Tortafen signature
            ' needs no check at all.
            If ObtenerValorAtributoEnNodo(oNodo.Parent, TipoAtributos.DirectorioPermiteArchivosNoFirmados) And Not (ObtenerValorAtributoEnNodo(oNodo.Parent, TipoAtributos.DirectorioRequiereFirmaTortafen)) Then
                Return True
            End If

            oNodoDocumento = oNodo
            ' Climbs from the file up to its Documento node; a Documento node must exist among the
            ' ancestors, since the loop has no other exit.
            While ObtenerValorAtributoEnNodo(oNodoDocumento, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                oNodoDocumento = oNodoDocumento.Parent
            End While
            ' Agent tables whose rows carry firma, nif, Id_Entidad and Ids_Funciones; the loops
            ' below scan every table in the set, not one named table.
            dSetAgentes = ObtenerValorAtributoEnNodo(oNodoDocumento, TipoAtributos.AgentesDocumento)


            ' A negative workflow id takes the current time as entry date; otherwise the stored
            ' entry date is used, and certificates must stay valid past this moment.
            If (ObtenerValorAtributoEnNodo(oNodoDocumento, TipoAtributos.IdObjetoUnicoWorkflow) < 0) Then
                fechaEntrada = Now
            Else
                fechaEntrada = ObtenerValorAtributoEnNodo(oNodoDocumento, TipoAtributos.FechaEntrada)
            End If

            'Obtenemos el id del grupo documental logado
            Dim idDocumentacion As Integer = ObtenerValorAtributoEnNodo(oNodo.Parent, TipoAtributos.EstructuraIdDocumentacion)
            ' The group id is a Number that can be Nothing; in that case the new-model branch
            ' checks nothing and the result stays True.
            Dim idGrupoDocumental As Number = CType(ObtenerValorAtributoEnNodo(oNodo.Parent, TipoAtributos.EstructuraIdGrupoDocumental), Number)
            ''Comprobamos si el documento es nuevo o es antiguo
            nuevoModelo = Me.ObtenerValorAtributoEnNodo(oNodo.Parent, TipoAtributos.DocumentoNuevoModelo)
            ' Only new-model documents go through the function-based rules; older ones fall to the
            ' Else branch.
            If nuevoModelo Then
                If Not idGrupoDocumental Is Nothing Then
                    Dim bRequiereCumplirPoliticaFirma As Boolean = False
                    ' Filter for the single configuration row of this group and documentation,
                    ' reused for both reads of the policy column.
                    Dim sFiltro As String = "Id_Grupo_Documental = " & idGrupoDocumental.Value & " And Id_Documentacion = " & idDocumentacion

                    ' Select(sFiltro)(0) needs at least one matching row in the types table;
                    ' DBNull leaves the policy off.
                    If Not m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion").Select(sFiltro)(0).Item("Necesita_Cumplir_Politica_Firma") Is System.DBNull.Value Then
                        ' A value of 1 turns the signature policy on, which later adds "CA <> 1"
                        ' to every signature filter.
                        If m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion").Select(sFiltro)(0).Item("necesita_Cumplir_Politica_Firma") = 1 Then
                            bRequiereCumplirPoliticaFirma = True
                        End If
                    End If
                    ' Functions the folder asks for, depending on whether the document modifies
                    ' previously visado documentation.
                    Dim dtFuncCarp As DataTable = GetFuncionesCarpeta(CInt(idGrupoDocumental.Value), idDocumentacion, CBool(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada)))

                    ' The function table is handed to the exception rules with the colegiados
                    ' table and the procedure type before its row count is read.
                    GetFuncionesCarpetaExcepciones(dtFuncCarp, dSetAgentes.Tables("colegiados"), CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdVisadoTramite), SolteVan.ComponentesDeServidor.Constantes.tiposTramite))


                    ' No functions to satisfy means the file counts as fully signed.
                    If dtFuncCarp.Rows.Count = 0 Then
                        Return True
                    End If

                    ' Functions exist but the file has no stored signatures, so it cannot be
                    ' complete.
                    Dim dtGuardarFirmaARchivo As DataTable = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DatosFirmasArchivo)
                    If dtGuardarFirmaARchivo Is Nothing OrElse dtGuardarFirmaARchivo.Rows.Count = 0 Then
                        Return False
                    End If

                    ' Firma = 1 functions are satisfied by any one signing agent holding the
                    ' function; Firma >= 2 functions are handled in the loop further down.
                    If dtFuncCarp.Select("Firma = " & 1).Length > 0 Then
                        ' Builds a quoted NIF list of every agent with firma = 1, for example
                        ' 'A','B', used in the IN filters below.
                        strJoinMiembros = ""
                        For Each tabla As DataTable In dSetAgentes.Tables
                            For Each dRow As DataRow In tabla.Rows
                                If (Not dRow("firma") Is DBNull.Value AndAlso dRow("firma") = 1) Then
                                    sNombreObjetoArchivo = dRow("nif")
                                    strJoinMiembros += "'" & sNombreObjetoArchivo & "',"
                                End If

                            Next

                        Next

                        ' When none of the file's signatures belongs to a signing agent,
                        ' bFirmasValidas is set True and the per-function loop below is skipped.
                        If dtGuardarFirmaARchivo.Select("nif in (" & strJoinMiembros & ")").Length = 0 And dtGuardarFirmaARchivo.Select("nif not in (" & strJoinMiembros & ")").Length >= 0 Then
                            bFirmasValidas = True
                        End If
                        ' Once a signing agent's signature is present, the result starts invalid
                        ' and becomes valid as soon as any signing agent holding one of the Firma =
                        ' 1 functions has a valid signature on the file.
                        If dtGuardarFirmaARchivo.Select("nif in (" & strJoinMiembros & ")").Length > 0 Then
                            bFirmasValidas = False

                            For Each drFuncCarpRow As DataRow In dtFuncCarp.Select("Firma = " & 1)

                                ' CA holds the function id here; it is compared as text with the
                                ' entries of each agent's Ids_Funciones.
                                CA = CInt(drFuncCarpRow("Id_Funcion"))

                                Dim bFirmadoPorTodos As Boolean = False
                                Dim stFuncionesEntidad As String
                                Dim bEncontrado As Boolean = False
                                For Each tabla As DataTable In dSetAgentes.Tables
                                    For Each dRow As DataRow In tabla.Rows
                                        If (Not dRow("firma") Is DBNull.Value AndAlso dRow("firma") = 1) Then

                                            idEntidad = dRow("Id_Entidad")
                                            ' Ids_Funciones is a comma-separated list; spaces are
                                            ' removed so "3, 5" splits into "3" and "5".
                                            stFuncionesEntidad = dRow("Ids_Funciones")
                                            If Not stFuncionesEntidad Is Nothing Then
                                                stFuncionesEntidad = stFuncionesEntidad.Replace(" ", "")
                                            End If
                                            sNombreObjetoArchivo = dRow("nif")
                                            ' decidi que derivara en firmante en error(TiposRequerimientosFirmaAchivosFuncion.Debe) 
                                            'aqui para que si hay algun represante y algun titular no deje finalizar con un titular pues la funcion es del rol titular
                                            strJoinMiembros += "'" & sNombreObjetoArchivo & "'"

                                            ' With CA = 5 and "3,5" the index is 1, so the agent
                                            ' holds the function and its signature is looked up.
                                            If Array.IndexOf(stFuncionesEntidad.Split(","), CStr(CA)) <> -1 Then
                                                bEncontrado = True
                                                ' The entry date is written as yyyy-MM-dd
                                                ' HH:mm:ss.fff so the filter expression can compare
                                                ' it with the certificate end date column.
                                                strTmp = "FechafinValidezCertificado>'" & fechaEntrada.ToString("yyyy-MM-dd HH:mm:ss.fff") & "'"
                                                '   Se hace para evitar casos de Cv-5352
                                                strTmp += " and NifENarchivo<>'' and NombreCaEnArchivo<>'' and NombreCaEnArchivo<>NombreEnArchivo And nif= '" & sNombreObjetoArchivo & "'"
                                                ' Under the signature policy, signatures with CA
                                                ' equal to 1 do not count.
                                                If bRequiereCumplirPoliticaFirma Then
                                                    strTmp += " And CA <> " & 1
                                                End If
                                                ' One valid signature from this agent satisfies the
                                                ' function; Exit For leaves only the row loop, and
                                                ' the table loop goes on without changing the flag.
                                                If dtGuardarFirmaARchivo.Select(strTmp).Length > 0 Then
                                                    bFirmadoPorTodos = True
                                                    Exit For
                                                End If

                                            End If

                                        End If

                                    Next

                                Next
                                ' The first Firma = 1 function with a matching valid signature
                                ' makes the result valid and ends the function loop.
                                If bEncontrado = True Then
                                    If bFirmadoPorTodos Then
                                        bFirmasValidas = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If

                    'Excepto la carpeta de justificantes de recepcion y anotaciones , que un solo firmante con no firma el archivo ya se consederá firmado por todos.
                    'SI tiene anotaciones el usuario en el trámite, el archivo no se podrá firmar.
                    For Each drFuncCarpRow As DataRow In dtFuncCarp.Select("Firma >= " & 2)

                        ' For Firma >= 2 every signing agent holding the function must have a
                        ' valid signature; bFirmadoPorTodos starts True and turns False at the
                        ' first agent without one.
                        CA = CInt(drFuncCarpRow("Id_Funcion"))
                        Dim bFirmadoPorTodos As Boolean = True
                        Dim stFuncionesEntidad As String
                        Dim bEncontrado As Boolean = False
                        For Each tabla As DataTable In dSetAgentes.Tables
                            For Each dRow As DataRow In tabla.Rows
                                If (Not dRow("firma") Is DBNull.Value AndAlso dRow("firma") = 1) Then

                                    idEntidad = dRow("Id_Entidad")
                                    stFuncionesEntidad = dRow("Ids_Funciones")
                                    If Not stFuncionesEntidad Is Nothing Then
                                        stFuncionesEntidad = stFuncionesEntidad.Replace(" ", "")
                                    End If
                                    sNombreObjetoArchivo = dRow("nif")
                                    If Array.IndexOf(stFuncionesEntidad.Split(","), CStr(CA)) <> -1 Then
                                        bEncontrado = True
                                        strTmp = "FechafinValidezCertificado>'" & fechaEntrada.ToString("yyyy-MM-dd HH:mm:ss.fff") & "'"

                                        '   Se hace para evitar casos de Cv-5352
                                        strTmp += " and NifENarchivo<>'' and NombreCaEnArchivo<>'' and NombreCaEnArchivo<>NombreEnArchivo And nif= '" & sNombreObjetoArchivo & "'"

                                        If bRequiereCumplirPoliticaFirma Then
                                            strTmp += " And CA <> " & 1
                                        End If

                                        ' A holder with no matching signature breaks the
                                        ' all-signed condition; Exit For leaves the row loop of
                                        ' the current table.
                                        If dtGuardarFirmaARchivo.Select(strTmp).Length = 0 Then
                                            bFirmadoPorTodos = False
                                            Exit For
                                        End If
                                    End If
                                End If

                            Next
                            ' After each agent table, a failed FirmaObligatoria function stops
                            ' scanning the remaining tables.
                            If bEncontrado = True Then
                                If Not bFirmadoPorTodos Then
                                    bFirmadoPorTodos = False
                                    If drFuncCarpRow("firma") = SolteVan.ComponentesDeServidor.Constantes.TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                                        Exit For
                                    End If

                                End If
                            End If

                        Next
                        ' If no signing agent holds the function it counts as unsigned, and a
                        ' FirmaObligatoria function ends the loop with False.
                        If Not bEncontrado Then
                            bFirmadoPorTodos = False
                            If drFuncCarpRow("firma") = SolteVan.ComponentesDeServidor.Constantes.TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                                bFirmasValidas = False
                                Exit For
                            End If
                        End If
                        ' A failed function sets False; for FirmaObligatoria the loop ends there,
                        ' while other values let later functions be checked.
                        If Not bFirmadoPorTodos Then
                            bFirmasValidas = False
                            If drFuncCarpRow("firma") = SolteVan.ComponentesDeServidor.Constantes.TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                                Exit For
                            End If
                        End If
                        ' A FirmaObligatoria function signed by all holders sets True and ends the
                        ' loop, overriding a False left by an earlier non-obligatory function.
                        If bFirmadoPorTodos Then
                            If drFuncCarpRow("firma") = SolteVan.ComponentesDeServidor.Constantes.TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                                bFirmasValidas = True
                                Exit For
                            End If

                        End If

                    Next

                    ' When the folder asks for the Tortafen signature, the file also needs a
                    ' signature with the NIF_COLEXIO constant and Ca = 3; this runs last and can
                    ' turn a True result into False.
                    If CBool(ObtenerValorAtributoEnNodo(oNodo.Parent, TipoAtributos.DirectorioRequiereFirmaTortafen)) Then
                        strTmp = "NifEnARchivo='" & SolteVan.ComponentesDeServidor.Constantes.NIF_COLEXIO & "' And Ca=" & 3
                        If dtGuardarFirmaARchivo.Select(strTmp).Length = 0 Then
                            bFirmasValidas = False
                        End If

                    End If
                End If
            Else
                ' Older documents use bFicheroFirmadoPorTodos without the function rules.
                bFirmasValidas = Me.bFicheroFirmadoPorTodos(oNodo, False)
            End If

            Return bFirmasValidas
        Catch exLog As LogSavedException
            ' Already logged, so it is passed on unchanged and not logged twice.
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Logs the original error remotely and replaces it with LogSavedException so callers
            ' only rethrow.
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' True when every Colegiados row with Firma = 1 has at least one row in Firmas with the same
    ''' Id_Entidad; oColegiados is replaced with a new list holding Id_Colegiado_Actual of each one
    ''' without. With no signing colegiados the result is True and the list empty.
    ''' </summary>
    Private Function ComprobarFirmanTodosArquitectosFirmantes(ByVal dSet As DataSet, ByRef oColegiados As ArrayList) As Boolean
        Try
            ComprobarFirmanTodosArquitectosFirmantes = True
            Dim drFirmantes As DataRow
            oColegiados = New ArrayList
            For Each drFirmantes In dSet.Tables("Colegiados").Select("Firma=1")
                ' Id_Entidad is concatenated unquoted into the filter, so it is read as a number.
                If dSet.Tables("Firmas").Select("Id_Entidad = " & drFirmantes("Id_Entidad")).Length = 0 Then
                    oColegiados.Add(drFirmantes("Id_Colegiado_Actual"))
                    ComprobarFirmanTodosArquitectosFirmantes = False
                End If
            Next
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Scans Firmas rows of structure types 1 and 2 that disallow unsigned files and whose id is in
    ''' oIdsCarpetas; a folder fails when one of its file rows (type 4) has no Fecha_firma or, if it
    ''' requires the Tortafen signature, lacks a signature with the NIF_COLEXIO constant. oCarpetas
    ''' is replaced with one HTML entry per failing folder: its title and the description of its
    ''' functions.
    ''' </summary>
    Private Function ComprobarCarpetasFirmaNecesaria(ByVal dSet As DataSet, ByVal oIdsCarpetas As ArrayList, ByRef oCarpetas As ArrayList, ByVal bDocModificado As Boolean, ByVal dSetAgentes As DataSet, ByVal iTipoTramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite) As Boolean
        Try
            oCarpetas = New ArrayList
            Dim drEstructura As DataRow
            Dim drArchivos As DataRow
            Dim bFirmasCorrectas As Boolean = True
            Dim sSeleccion As String
            ' sSeleccion is reused for the file and signature filters; For Each evaluates this
            ' Select once, so reassigning it inside the loop does not affect the folders scanned.
            sSeleccion = "(Id_Tipo_Estructura= " & 2 & " Or Id_Tipo_Estructura= " & 1 & ") And Permitir_Archivos_No_Firmados = 0"
            For Each drEstructura In dSet.Tables("Firmas").Select(sSeleccion)

                If oIdsCarpetas.Contains(drEstructura("Id_Estructura")) Then
                    sSeleccion = "Id_Tipo_Estructura= " & 4 & " And Id_Estructura_Padre=" & drEstructura("Id_Estructura")
                    Dim drArchivosDeCarpeta As DataRow() = dSet.Tables("Firmas").Select(sSeleccion)
                    ' The folder row is looked up by Id_Estructura for each of the three values
                    ' and must exist.
                    Dim idGrupoDocumental As Integer = dSet.Tables("Firmas").Select("Id_Estructura=" & drEstructura("Id_Estructura"))(0)("id_grupo_documental")
                    Dim idDocumentacion As Integer = dSet.Tables("Firmas").Select("Id_Estructura=" & drEstructura("Id_Estructura"))(0)("id_documentacion")
                    Dim requiereEvlaRex As New Number(dSet.Tables("Firmas").Select("Id_Estructura=" & drEstructura("Id_Estructura"))(0)("requiere_firma_tortafen"))
                    ' A null requiere_firma_tortafen is taken as 0, meaning not required.
                    If requiereEvlaRex.IsNothing Then requiereEvlaRex = New Number(0)
                    ' The description is built once per folder and forms part of the entry added
                    ' to oCarpetas.
                    Dim sFuncionesCarpeta As String = MuestraFuncionesCarpetaDescripcion(GetFuncionesCarpeta(idGrupoDocumental, idDocumentacion, bDocModificado, dSetAgentes, iTipoTramite), bDocModificado, requiereEvlaRex.Value)

                    For Each drArchivos In drArchivosDeCarpeta

                        ' An unsigned file marks the folder as failing; Exit For moves on to the
                        ' next folder once its entry is added.
                        If (drArchivos("Fecha_firma") Is DBNull.Value) Then
                            If Not oCarpetas.Contains(drEstructura("Titulo") & ":<br/> &nbsp; &nbsp; " & sFuncionesCarpeta) Then
                                oCarpetas.Add(drEstructura("Titulo") & ":<br/> &nbsp; &nbsp; " & sFuncionesCarpeta)
                                bFirmasCorrectas = False
                                Exit For
                            End If
                        End If
                        ' When the Tortafen signature is required, each file's signatures are
                        ' fetched from the server component by id_archivo.
                        If requiereEvlaRex.Value = 1 Then
                            Dim [of] As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
                            Dim dtFirmasArchivo As DataTable = [of].DameFirmasDeArchivoNuevasFirmas(Nothing, drArchivos("id_archivo"))
                            sSeleccion = " nif_en_Archivo='" & SolteVan.ComponentesDeServidor.Constantes.NIF_COLEXIO + "'"
                            If dtFirmasArchivo.Select(sSeleccion).Length = 0 Then
                                If Not oCarpetas.Contains(drEstructura("Titulo") & ":<br/> &nbsp; &nbsp; " & sFuncionesCarpeta) Then
                                    oCarpetas.Add(drEstructura("Titulo") & ":<br/> &nbsp; &nbsp; " & sFuncionesCarpeta)
                                    bFirmasCorrectas = False
                                    Exit For
                                End If

                            End If
                        End If
                    Next
                End If
            Next
            ' False if any folder got an entry in oCarpetas; True if none did, including when no
            ' folder matches.
            Return bFirmasCorrectas
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function
    ''' <summary>
    ''' For folders with Firma_Homogenea = 1, compares the signer entities (Id_Entidad not -1) of
    ''' each file listed in oIdsArchivos with those of the first file checked, using
    ''' Utilidades.CompareArrays. The reference set comes from the first file across all folders,
    ''' not per folder. oCarpetas gets the title of every homogeneous folder whatever the result; a
    ''' Nothing oIdsArchivos is treated as empty, which gives True.
    ''' </summary>
    Private Function ComprobarCarpetasFirmaHomogenea(ByVal dSet As DataSet, ByVal oIdsArchivos As ArrayList, ByRef oCarpetas As ArrayList) As Boolean
        Dim drEstructura As DataRow
        Dim drArchivos As DataRow
        Dim drFirmas As DataRow
        Dim drFirmasArchivo As DataRow()
        Dim idArchivo As Integer = 0
        Dim oIdEntidadesFirmantes As ArrayList
        Dim oIdEntidadesFirmantesFichero As ArrayList
        Dim bRecapMismosFirmantes As Boolean
        Dim bPrimerRegistro As Boolean
        Try
            oIdsArchivos = If(oIdsArchivos, New ArrayList)
            idArchivo = 0
            Dim bRecapacionsinFirmantesValido As Boolean = True
            bPrimerRegistro = True

            oIdEntidadesFirmantes = New ArrayList
            oIdEntidadesFirmantesFichero = New ArrayList
            oCarpetas = New ArrayList
            For Each drEstructura In dSet.Tables("Firmas").Select("(Id_Tipo_Estructura= " & 1 & " Or Id_Tipo_Estructura=" & 2 & ") And Firma_Homogenea = 1")
                oCarpetas.Add(drEstructura("Titulo"))

                If bRecapacionsinFirmantesValido Then
                    For Each drArchivos In dSet.Tables("Firmas").Select("Id_Tipo_Estructura= " & 4 & " And Id_Estructura_Padre=" & drEstructura("Id_Estructura"))
                        If oIdsArchivos.Contains(drArchivos("Id_Archivo")) Then
                            ' idArchivo skips a file whose id matches the previous one, so it is
                            ' not compared again.
                            If (idArchivo <> drArchivos("Id_Archivo")) Then
                                idArchivo = drArchivos("Id_Archivo")
                                oIdEntidadesFirmantes.Clear()
                                drFirmasArchivo = dSet.Tables("Firmas").Select("Id_Entidad <> -1 And Id_Archivo=" & drArchivos("Id_Archivo"))
                                For Each drFirmas In drFirmasArchivo
                                    ' Only the first file fills the reference list; later files
                                    ' fill oIdEntidadesFirmantes, which is cleared per file.
                                    If bPrimerRegistro Then
                                        oIdEntidadesFirmantesFichero.Add(drFirmas("Id_Entidad"))
                                    End If
                                    oIdEntidadesFirmantes.Add(drFirmas("Id_Entidad"))
                                Next
                                bPrimerRegistro = False
                                bRecapMismosFirmantes = Utilidades.CompareArrays(oIdEntidadesFirmantesFichero, oIdEntidadesFirmantes)
                                If Not bRecapMismosFirmantes Then
                                    ' After a mismatch the file loop stops; the folder loop goes
                                    ' on adding titles but does no more comparisons.
                                    bRecapacionsinFirmantesValido = False
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            Return bRecapacionsinFirmantesValido
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The lists are dropped in Finally; oIdsArchivos is ByVal, so the caller's reference
            ' is untouched.
            oIdEntidadesFirmantesFichero = Nothing
            oIdEntidadesFirmantes = Nothing
            oIdsArchivos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Recursively adds folder ids and file ids under oNodo to the ByRef lists, skipping
    ''' duplicates. bArchivosEnUso is shared across all calls: once a file is found locked, every
    ''' pending call returns at once and the lists stay partial.
    ''' </summary>
    Private Sub GetIdsEstructurasNodo(ByVal oNodo As TreeNode, ByRef oIdsCarpetas As ArrayList, ByRef oIdsArchivos As ArrayList, ByRef bArchivosEnUso As Boolean)
        Dim oChildNode As TreeNode
        Dim iTipoEstructura As Integer

        Try
            If bArchivosEnUso Then
                Exit Sub
            End If
            ' Directorio nodes add their own id and still fall into the Else branch, so their
            ' children are visited.
            iTipoEstructura = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo)
            If iTipoEstructura = TipoNodo.Directorio Then
                Dim oIdEstructura As Integer = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructura)
                If Not oIdsCarpetas.Contains(oIdEstructura) Then
                    oIdsCarpetas.Add(oIdEstructura)

                End If
            End If
            If iTipoEstructura = TipoNodo.Fichero Then
                Dim oIdArchivo As Integer = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ArchivoIdArchivo)
                Dim sRutaArchivo As String = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ArchivoRutaServidor)
                Dim o As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                ' The server's base path is fetched for each file and joined with the file's
                ' relative path.
                Dim sRutaBaseEstructuraDocumental As String = o.DameRutaBaseEstructuraDocumental
                Dim sRutaCompletaArchivo As String = System.IO.Path.Combine(sRutaBaseEstructuraDocumental, sRutaArchivo)
                ' A locked file sets the shared flag and stops the walk.
                If ArchivoEnUso(sRutaCompletaArchivo) Then
                    bArchivosEnUso = True
                    Exit Sub
                End If

                'Evitar añadir el mismo archivo repetido
                If Not oIdsArchivos.Contains(oIdArchivo) Then
                    oIdsArchivos.Add(oIdArchivo)
                End If
            Else
                oChildNode = oNodo.FirstNode
                While Not oChildNode Is Nothing
                    GetIdsEstructurasNodo(oChildNode, oIdsCarpetas, oIdsArchivos, bArchivosEnUso)
                    oChildNode = oChildNode.NextNode
                End While
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Comprobar que un fichero no esta en uso, intentando abrirlo como destino en exclusiva.
    ''' </summary>
    ''' <param name="sRutaArchivo">Ruta completa del archivo.</param>
    ''' <returns>Valor lógico que indica si el archivo está en uso</returns>
    ''' <remarks></remarks>
    Private Function ArchivoEnUso(ByVal sRutaArchivo As String) As Boolean
        ' Any exception, such as a sharing violation or denied access, is reported as in use.
        Try
            Dim iNumArchivo As Short
            iNumArchivo = FreeFile()
            ' LockReadWrite opening fails while another process holds the file; FileClose releases
            ' the handle at once so the check leaves no lock behind.
            FileOpen(iNumArchivo, sRutaArchivo, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
            FileClose(iNumArchivo)
            ArchivoEnUso = False
        Catch ex As Exception
            ArchivoEnUso = True
        End Try
    End Function

    ''' <summary>
    ''' Walks the subtree and, for each file node, stores the result of
    ''' ComprobarFirmaRequeridaCompletaArchivo as FirmaRequeridaCompletada and refreshes its icon;
    ''' other node types are only descended into.
    ''' </summary>
    Private Sub ComprobarFirmaRequeridaCompletaArchivosDedocumento(ByVal oNodo As TreeNode)
        Dim oChildNode As TreeNode
        Dim iTipoEstructura As Integer

        Try

            iTipoEstructura = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoNodo)
            If iTipoEstructura = TipoNodo.Fichero Then
                ' The Boolean attribute is written before PonIconoSegunNodo, which sets the icon
                ' for the node.
                AsignarAtributoANodo(oNodo, "FirmaRequeridaCompletada", TipoAtributos.FirmaRequeridaCompletada, False, GetType(Boolean), ComprobarFirmaRequeridaCompletaArchivo(oNodo))
                PonIconoSegunNodo(oNodo)
            Else
                oChildNode = oNodo.FirstNode
                While Not oChildNode Is Nothing
                    ComprobarFirmaRequeridaCompletaArchivosDedocumento(oChildNode)
                    oChildNode = oChildNode.NextNode
                End While
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Returns the distinct Id_Funcion values configured for the node's group and documentation; no
    ''' matching rows give an empty list.
    ''' </summary>
    Private Function GetFuncionCarpetaSeleccionada(ByVal oNodo As TreeNode) As ArrayList
        Dim idDocumentacion As Integer
        Dim idGrupoDocumental As Integer
        Dim sFiltro As String
        Dim drFunciones As DataRow
        Dim oFuncionesCarpeta As ArrayList
        Try
            oFuncionesCarpeta = New ArrayList

            'Obtenemos el id del id dela documentación logado
            idDocumentacion = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdDocumentacion)
            'Obtenemos el id del grupo documental logado
            Dim oIdGrupoDocumental As Number = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdGrupoDocumental)
            ' A node whose group attribute is Nothing fails here, and the error ends as
            ' LogSavedException.
            idGrupoDocumental = oIdGrupoDocumental.Value
            sFiltro = "Id_Grupo_Documental = " & idGrupoDocumental & " And Id_Documentacion = " & idDocumentacion
            ' The same filter is run twice, once to test for rows and once to read them; Contains
            ' keeps each function id once.
            If m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_Funciones").Select(sFiltro).Length > 0 Then
                For Each drFunciones In m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_Funciones").Select(sFiltro)
                    If Not oFuncionesCarpeta.Contains(drFunciones("Id_Funcion")) Then
                        oFuncionesCarpeta.Add(drFunciones("Id_Funcion"))
                    End If
                Next
            End If

            Return oFuncionesCarpeta
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

#End Region

End Class
