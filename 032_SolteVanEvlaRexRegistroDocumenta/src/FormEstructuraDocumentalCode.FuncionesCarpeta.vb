' Builds, filters and describes the lists of professional roles (funciones) whose signatures a
' documentary folder requires. The role rules come from the TIPOS tables cached in
' m_frm.m_dSetTipos, and the signing agents come from a DataSet the caller supplies. Tree-node
' overloads read the folder's documentation id, group id and previously-visaed flag from node
' attributes and pass them to id-based overloads that do the work. The certificate path fills a
' six-column Funciones table with each role's name, code, signing agents and their NIFs. For
' Visado procedures, the exception paths then prune that table to roles held by owner colegiados,
' restoring the full list if nothing would remain, while a separate pair builds a plain
' four-column role list with the same pruning and the last method turns such a table into display
' text. Every method logs unexpected exceptions remotely and rethrows them as LogSavedException,
' passing already-logged ones through untouched.
Imports Syncfusion.Windows.Forms.Tools
Imports SolteVan.EvlaRex.RegistroDocumental.CertificadoTramitacion


Imports Generic
Imports Generic.Security
Imports Syncfusion.Windows.Forms.Grid.Grouping

Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Arquitectos

Imports SolteVan.EvlaRex.Entidades


Imports SolteVan.EvlaRex.Seguridad

Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Imports SolteVan.EvlaRex.Avisos

Imports CollaborativeUserInterface.HandlerTree
Imports SolteVan.EvlaRex.RegistroDocumental.ComponentesDeFirma
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Gui.Controls
Imports System.Text
Imports SolteVan.Utilidades
Imports Gui.Forms

Imports CollaborativeUserInterface

Partial Public Class FormEstructuraDocumentalCode



    ''' <summary>
    ''' For the folder given by the documentation id and group, deletes from dtFunciones each
    ''' current role that no owned signing colegiado holds; without a group id the table is left as
    ''' it is. dtFunciones is expected to carry an id_funcion column, as built by
    ''' GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirma.
    ''' </summary>
    Private Function GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirmaExcepciones(ByVal iIdDocumentacion As Integer, ByVal nIdGrupoDocumental As Generic.ServiceComponents.Number, ByVal iDocumentacionPreviaVisada As Byte, ByVal dSetAgentesDocumento As DataSet, ByRef dtFunciones As DataTable) As DataRow()
        Try

            Dim oRows() As DataRow
            If nIdGrupoDocumental IsNot Nothing AndAlso nIdGrupoDocumental.IsNothing = False Then
                Dim iIdGrupoDocumental As Integer
                iIdGrupoDocumental = CInt(nIdGrupoDocumental.Value)
                Dim oRowsPrev() As DataRow
                ' The filter is built by concatenating the two integer ids, e.g. group 4 and
                ' documentation 9 give "Id_Grupo_Documental = 4 And Id_Documentacion = 9".
                Dim sWhere As String = "Id_Grupo_Documental = " & iIdGrupoDocumental & " And Id_Documentacion = " & iIdDocumentacion

                ' Only rows with a null fecha_final count as current rules; unless the
                ' documentation modifies previously visaed documentation (value 1), rules flagged
                ' aplicacion_modificados are also excluded.
                If iDocumentacionPreviaVisada = 1 Then
                    oRowsPrev = m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_funciones").Select(sWhere & " And fecha_final Is null ")
                Else
                    oRowsPrev = m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_funciones").Select(sWhere & " And fecha_final Is null And aplicacion_modificados=0")
                End If
                Dim oRowPrev As DataRow
                Dim oRow As DataRow
                Dim sIdsFunciones As String
                Dim sAgentes As String
                Dim sSIFs As String
                Dim bEsta As Boolean
                Dim oAdminSeg As AdminSeguridad
                Dim dtFuncionesGuardar As DataTable
                ' Snapshot taken before any deletion, so the table can be restored if the filter
                ' would leave it empty.
                dtFuncionesGuardar = dtFunciones.Copy
                For Each oRowPrev In oRowsPrev
                    bEsta = False
                    sAgentes = ""
                    sSIFs = ""
                    oAdminSeg = New AdminSeguridad()
                    ' Only agents marked Firma = 1 in the colegiados table count, and of those
                    ' only the ones AdminSeguridad reports as owned through their id_entidad.
                    For Each oRow In dSetAgentesDocumento.Tables("colegiados").Select("Firma = 1")
                        sIdsFunciones = CStr(oRow("Ids_Funciones"))
                        If oAdminSeg.EsPropietario(oRow("id_entidad")) Then
                            ' Ids_Funciones is a comma-separated list compared token by token
                            ' without trimming, so "12,30" matches role 30 while "12, 30" yields
                            ' the token " 30" and does not.
                            If Array.IndexOf(sIdsFunciones.Split(CChar(",")), oRowPrev("Id_Funcion").ToString) <> -1 Then
                                sAgentes = sAgentes & oRow("Nombre") & " | "
                                sSIFs = sSIFs & oRow("Nif") & "|"
                                bEsta = True
                            End If
                        End If

                    Next
                    ' A role that no owned signing agent holds is deleted from dtFunciones; only
                    ' the first row with that id_funcion is affected.
                    If bEsta = False Then
                        If dtFunciones.Select("id_funcion=" & oRowPrev("Id_Funcion")).Length > 0 Then
                            dtFunciones.Select("id_funcion=" & oRowPrev("Id_Funcion"))(0).Delete()
                        End If
                    End If
                Next
                ' If rows remain, the deletions are committed; otherwise the caller's reference is
                ' replaced with a copy of the snapshot, so filtering out every role falls back to
                ' the unfiltered list.
                If dtFunciones.Rows.Count > 0 Then
                    dtFunciones.AcceptChanges()
                Else
                    dtFunciones = dtFuncionesGuardar.Copy()
                End If

            End If
        Catch ex As Log.LogSavedException
            ' Already-logged exceptions pass straight up; any other is written to the remote log
            ' and replaced by a fresh LogSavedException, so callers see only that type.
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Node-driven entry to the owner filter: it acts only when the node's IdVisadoTramite
    ''' attribute equals tiposTramite.Visado, otherwise dtFunciones is untouched.
    ''' </summary>
    Private Function GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirmaExcepciones(ByVal oNodo As TreeNode, ByVal dSetAgentesDocumento As DataSet, ByRef dtFunciones As DataTable) As DataRow()

        Try
            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdVisadoTramite) = tiposTramite.Visado Then
                Dim iIdDocumentacion As Integer
                iIdDocumentacion = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdDocumentacion))
                Dim nIdGrupoDocumental As Generic.ServiceComponents.Number
                nIdGrupoDocumental = CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdGrupoDocumental), Generic.ServiceComponents.Number)
                Dim iDocumentacionPreviaVisada As Integer
                ' The attribute is read as Integer and narrowed implicitly to the Byte parameter
                ' of the id-based overload; a value outside 0 to 255 raises an overflow that ends
                ' in the logged-exception path.
                iDocumentacionPreviaVisada = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada))
                GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirmaExcepciones(iIdDocumentacion, nIdGrupoDocumental, iDocumentacionPreviaVisada, dSetAgentesDocumento, dtFunciones)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads the folder's ids from node attributes and also counts its immediate child nodes
    ''' (GetNodeCount(False) excludes deeper descendants), which the id-based overload uses to
    ''' decide whether signature policy applies.
    ''' </summary>
    Private Function GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirma(ByVal oNodo As TreeNode, ByVal dSetAgentesDocumento As DataSet, ByRef dtFunciones As DataTable, ByRef bNecesitaCumplirPoliticaFirma As Boolean, ByRef bExistePuedefirmar As Boolean) As DataRow()
        Try
            Dim iIdDocumentacion As Integer
            iIdDocumentacion = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdDocumentacion))
            Dim nIdGrupoDocumental As Generic.ServiceComponents.Number
            nIdGrupoDocumental = CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdGrupoDocumental), Generic.ServiceComponents.Number)
            Dim iDocumentacionPreviaVisada As Integer
            iDocumentacionPreviaVisada = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada))
            Dim iCountNodos As Integer = oNodo.GetNodeCount(False)
            Return GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirma(iIdDocumentacion, nIdGrupoDocumental, iDocumentacionPreviaVisada, iCountNodos, dSetAgentesDocumento, dtFunciones, bNecesitaCumplirPoliticaFirma, bExistePuedefirmar)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Adds to dtFunciones one row per current role of the folder, with the role's name, code and
    ''' the names and NIFs of agents who may sign for it, and reports two flags through ByRef
    ''' parameters. A Nothing table is created first, so the caller may pass Nothing and receive the
    ''' new table. Roles already present are skipped, so repeated calls for several folders
    ''' accumulate distinct roles. The flags are only ever set to True here, so otherwise they keep
    ''' the caller's value.
    ''' </summary>
    Private Function GetFuncionesCarpetaSeleccionadaParaMostrarCertificadosDeFirma(ByVal iIdDocumentacion As Integer, ByVal nIdGrupoDocumental As Generic.ServiceComponents.Number, ByVal iDocumentacionPreviaVisada As Byte, ByVal iCountNodos As Integer, ByVal dSetAgentesDocumento As DataSet, ByRef dtFunciones As DataTable, ByRef bNecesitaCumplirPoliticaFirma As Boolean, ByRef bExistePuedefirmar As Boolean) As DataRow()
        Try
            If dtFunciones Is Nothing Then
                dtFunciones = New DataTable("Funciones")
                ' Id_Funcion and Firma are typed Int32 so filters such as "Id_Funcion = 30"
                ' compare numerically; the other columns hold strings.
                dtFunciones.Columns.Add("Id_Funcion", Type.GetType("System.Int32"))
                dtFunciones.Columns.Add("Nombre")
                dtFunciones.Columns.Add("Codigo")
                dtFunciones.Columns.Add("Agentes")
                dtFunciones.Columns.Add("Nifs")
                dtFunciones.Columns.Add("Firma", Type.GetType("System.Int32"))
            End If
            If nIdGrupoDocumental IsNot Nothing AndAlso nIdGrupoDocumental.IsNothing = False Then

                Dim iIdGrupoDocumental As Integer
                iIdGrupoDocumental = CInt(nIdGrupoDocumental.Value)
                Dim sIdDocumentacion As String
                sIdDocumentacion = "Id_Grupo_Documental = " & iIdGrupoDocumental & " And Id_Documentacion = " & iIdDocumentacion


                ' Policy compliance is required only when the folder's first matching
                ' documentation row has Necesita_Cumplir_Politica_Firma equal to 1 and the node
                ' has at least one child; a missing documentation row makes Select(...)(0) throw
                ' and ends in the logged-exception path.
                If m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion").Select(sIdDocumentacion)(0).Item("Necesita_Cumplir_Politica_Firma") IsNot DBNull.Value AndAlso m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion").Select(sIdDocumentacion)(0).Item("necesita_Cumplir_Politica_Firma") = 1 AndAlso iCountNodos > 0 Then
                    bNecesitaCumplirPoliticaFirma = True
                End If
                Dim oRowsPrev() As DataRow
                Dim sWhere As String = "Id_Grupo_Documental = " & iIdGrupoDocumental & " And Id_Documentacion = " & iIdDocumentacion

                ' Same rule selection as the owner filter: current rules only, and modified-only
                ' rules just when iDocumentacionPreviaVisada is 1.
                If iDocumentacionPreviaVisada = 1 Then
                    oRowsPrev = m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_funciones").Select(sWhere & " And fecha_final Is null ")
                Else
                    oRowsPrev = m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_funciones").Select(sWhere & " And fecha_final Is null And aplicacion_modificados=0")
                End If
                Dim oRowPrev As DataRow
                Dim oRow As DataRow
                Dim iIdFuncion As Integer
                Dim sIdsFunciones As String
                Dim sAgentes As String
                Dim sNifs As String
                For Each oRowPrev In oRowsPrev
                    ' Any current rule with Firma = 1 sets the flag, whether or not its role is
                    ' newly added below.
                    If oRowPrev("Firma") = 1 Then
                        bExistePuedefirmar = True
                    End If
                    sIdDocumentacion = "Id_Funcion = " & oRowPrev("Id_Funcion")
                    sAgentes = ""
                    sNifs = ""
                    ' Deduplication by Id_Funcion; sIdDocumentacion is reused here as the role
                    ' filter text.
                    If dtFunciones.Select(sIdDocumentacion).Length = 0 Then

                        Dim oRowFuncion As DataRow
                        oRowFuncion = dtFunciones.NewRow
                        iIdFuncion = CInt(oRowPrev("Id_Funcion"))
                        oRowFuncion("Id_Funcion") = iIdFuncion
                        oRowFuncion("Firma") = oRowPrev("Firma")
                        ' Name and code come from the first row of
                        ' Tipos_Documentos_Funciones_Colegiados for the role; an unknown role id
                        ' makes the (0) index fail.
                        oRowFuncion("Nombre") = m_frm.m_dSetTipos.Tables("Tipos_Documentos_Funciones_Colegiados").Select("Tipos_Documentos_Funciones_Colegiados.Id_Funcion = " & iIdFuncion)(0).Item("Nombre")
                        oRowFuncion("Codigo") = m_frm.m_dSetTipos.Tables("Tipos_Documentos_Funciones_Colegiados").Select("Tipos_Documentos_Funciones_Colegiados.Id_Funcion = " & iIdFuncion)(0).Item("Codigo")
                        ' Every table of the agents DataSet is scanned, so each must carry Firma,
                        ' Ids_Funciones, Nombre and Nif columns; an agent listed in several tables
                        ' is appended once per table.
                        For Each oTable As DataTable In dSetAgentesDocumento.Tables
                            For Each oRow In oTable.Select("Firma = 1")
                                sIdsFunciones = CStr(oRow("Ids_Funciones"))
                                If sIdsFunciones IsNot Nothing Then
                                    ' Spaces are removed before splitting, so "12, 30" and "12,30"
                                    ' both match role 30.
                                    sIdsFunciones = sIdsFunciones.Replace(" ", "")
                                End If
                                If Array.IndexOf(sIdsFunciones.Split(CChar(",")), iIdFuncion.ToString) <> -1 Then
                                    sAgentes = sAgentes & oRow("Nombre") & " | "
                                    sNifs = sNifs & oRow("Nif") & "|"
                                End If
                            Next

                        Next
                        ' Each name is followed by " | " and each NIF by "|", so the trailing
                        ' separator is cut by 3 and 1 characters; for agents A and B with NIFs X
                        ' and Y, "A | B | " becomes "A | B" and "X|Y|" becomes "X|Y". Both strings
                        ' grow together, so checking sAgentes covers sNifs.
                        If sAgentes <> "" Then
                            sAgentes = sAgentes.Substring(0, sAgentes.Length - 3)
                            sNifs = sNifs.Substring(0, sNifs.Length - 1)
                        End If
                        oRowFuncion("Agentes") = sAgentes
                        oRowFuncion("Nifs") = sNifs
                        dtFunciones.Rows.Add(oRowFuncion)
                    End If
                Next
                ' Returns the selected rule rows themselves, not the rows of dtFunciones.
                Return oRowsPrev
            Else
                'sin grupo habrá que sacar solo el de redaccion.if
                Dim iIdFuncion As Integer
                ' Without a group only role 30 is listed, always as FirmaObligatoria; neither
                ' ByRef flag is touched on this path.
                iIdFuncion = 30
                Dim sIdDocumentacion As String
                sIdDocumentacion = "Id_Funcion = " & iIdFuncion

                Dim sAgentes As String = ""
                Dim sNifs As String = ""
                ' Skipped when role 30 is already in the table from an earlier call.
                If dtFunciones.Select(sIdDocumentacion).Length = 0 Then

                    Dim oRowFuncion As DataRow
                    oRowFuncion = dtFunciones.NewRow
                    oRowFuncion("Id_Funcion") = iIdFuncion
                    oRowFuncion("Firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria
                    oRowFuncion("Nombre") = m_frm.m_dSetTipos.Tables("Tipos_Documentos_Funciones_Colegiados").Select("Tipos_Documentos_Funciones_Colegiados.Id_Funcion = " & 30)(0).Item("Nombre")
                    oRowFuncion("Codigo") = m_frm.m_dSetTipos.Tables("Tipos_Documentos_Funciones_Colegiados").Select("Tipos_Documentos_Funciones_Colegiados.Id_Funcion = " & 30)(0).Item("Codigo")
                    For Each oTable As DataTable In dSetAgentesDocumento.Tables
                        For Each oRow As DataRow In oTable.Select("Firma = 1")   'es para la funcion de redactor
                            Dim sIdsFunciones As String = CStr(oRow("Ids_Funciones"))
                            ' As in the grouped branch, spaces are stripped so that a list
                            ' stored as "12, 30" still matches role 30.
                            sIdsFunciones = sIdsFunciones.Replace(" ", "")
                            If Array.IndexOf(sIdsFunciones.Split(CChar(",")), iIdFuncion.ToString) <> -1 Then 'SI esta entre los de la funcion
                                sAgentes = sAgentes & oRow("Nombre") & " | "
                                sNifs = sNifs & oRow("Nif") & "|"

                            End If
                        Next
                    Next
                    ' Same separator trimming as in the grouped branch.
                    If sAgentes <> "" Then
                        sAgentes = sAgentes.Substring(0, sAgentes.Length - 3)
                        sNifs = sNifs.Substring(0, sNifs.Length - 1)
                    End If


                    oRowFuncion("Agentes") = sAgentes
                    oRowFuncion("Nifs") = sNifs
                    dtFunciones.Rows.Add(oRowFuncion)
                End If
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds a four-column list of the folder's current roles with their Firma requirement, name
    ''' and code, without agents. Columns are added without a type, so Id_Funcion and Firma are
    ''' stored as strings. bModificado True keeps rules flagged aplicacion_modificados; False drops
    ''' them.
    ''' </summary>
    Private Function GetFuncionesCarpeta(ByVal iIdGrupoDocumental As Integer, ByVal iIdDocumentacion As Integer, ByVal bModificado As Boolean) As DataTable
        Try
            Dim dtFunciones As DataTable
            ' dtFunciones is a fresh local, so this block always runs and each call starts from an
            ' empty table.
            If dtFunciones Is Nothing Then
                dtFunciones = New DataTable("Funciones")
                dtFunciones.Columns.Add("Id_Funcion")
                dtFunciones.Columns.Add("Firma")
                dtFunciones.Columns.Add("Nombre")
                dtFunciones.Columns.Add("Codigo")
            End If
            Dim oRowsPrev() As DataRow
            Dim sWhere As String = "Id_Grupo_Documental = " & iIdGrupoDocumental & " And Id_Documentacion = " & iIdDocumentacion & " And Fecha_final Is null "
            If bModificado = False Then
                sWhere = sWhere & " And aplicacion_modificados = 0"
            End If
            oRowsPrev = m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion_funciones").Select(sWhere)
            Dim oRowPrev As DataRow
            Dim oRow As DataRow
            Dim iIdFuncion As Integer
            Dim sIdDocumentacion As String
            For Each oRowPrev In oRowsPrev
                sIdDocumentacion = "Id_Funcion = " & oRowPrev("Id_Funcion")
                ' A role appearing in several rule rows is listed once, keeping the Firma of its
                ' first rule row.
                If dtFunciones.Select(sIdDocumentacion).Length = 0 Then
                    oRow = dtFunciones.NewRow
                    iIdFuncion = CInt(oRowPrev("Id_Funcion"))
                    oRow("Id_Funcion") = iIdFuncion
                    oRow("Firma") = oRowPrev("Firma")
                    oRow("Nombre") = m_frm.m_dSetTipos.Tables("Tipos_Documentos_Funciones_Colegiados").Select("Tipos_Documentos_Funciones_Colegiados.Id_Funcion = " & iIdFuncion)(0).Item("Nombre")
                    oRow("Codigo") = m_frm.m_dSetTipos.Tables("Tipos_Documentos_Funciones_Colegiados").Select("Tipos_Documentos_Funciones_Colegiados.Id_Funcion = " & iIdFuncion)(0).Item("Codigo")
                    dtFunciones.Rows.Add(oRow)
                End If
            Next
            Return dtFunciones
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' For Visado with TORNERA, the list is reduced to the roles of the owner
    ''' colegiados. If nothing would remain, the full list is kept. Other procedure types leave
    ''' dtFunciones unchanged.
    ''' </summary>
    Private Sub GetFuncionesCarpetaExcepciones(ByRef dtFunciones As DataTable, ByVal dtColegiados As DataTable, ByVal TipoTramite As tiposTramite)
        ' Owner role ids are gathered into one comma-terminated string before any row is removed;
        ' dtFunciones is ByRef, so the restore below replaces the caller's table.
        Try
            Dim sSIFsfuncionesTortafen As String = ""
            If TipoTramite = tiposTramite.Visado Then
                Dim oAdminSeg As New AdminSeguridad()
                For Each oRow As DataRow In dtColegiados.Rows
                    ' Entities are checked only while TORNERA is set; for each owned colegiado,
                    ' the ids_funciones of the first row with the same id_entidad is appended with
                    ' a trailing comma.
                    If TORNERA AndAlso oAdminSeg.EsPropietario(oRow("id_entidad")) Then 'Para la tortafen let por define solo metemos al colegiado de la tortafen si lo hubiera
                        Dim oRowsColegiados() As DataRow = dtColegiados.Select("id_entidad=" & oRow("id_entidad"))
                        If oRowsColegiados.Length > 0 Then

                            sSIFsfuncionesTortafen = sSIFsfuncionesTortafen & oRowsColegiados(0)("ids_funciones") & ","
                        End If
                    End If

                Next
                ' Example: owners with "12, 30" and "45" give "12, 30,45,", which after removing
                ' spaces splits into 12, 30, 45 and an empty token; a role 7 row is deleted while
                ' 30 stays.
                If sSIFsfuncionesTortafen <> "" And dtFunciones.Rows.Count > 0 Then
                    Dim dtFuncionesGuardar As DataTable = dtFunciones.Copy()
                    ' Iterates over the copy because rows of dtFunciones are deleted inside the
                    ' loop.
                    For Each oRow As DataRow In dtFuncionesGuardar.Rows
                        If Array.IndexOf(sSIFsfuncionesTortafen.Replace(" ", "").Split(CChar(",")), oRow("id_funcion").ToString) = -1 Then 'Si ese id de funcion no lo tiene la tortafen lo quitamos
                            dtFunciones.Select("id_funcion=" & oRow("id_funcion"))(0).Delete()
                        End If
                    Next
                    ' As in the certificate filter, deletions are committed if anything remains,
                    ' otherwise the unfiltered copy is put back.
                    If dtFunciones.Rows.Count > 0 Then
                        dtFunciones.AcceptChanges()
                    Else
                        dtFunciones = dtFuncionesGuardar.Copy
                    End If
                End If
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Combines the plain role list for the folder with the owner pruning for Visado procedures;
    ''' dSetAgentes must contain a Colegiados table.
    ''' </summary>
    Private Function GetFuncionesCarpeta(ByVal iIdGrupoDocumental As Integer, ByVal iIdDocumentacion As Integer, ByVal bModificado As Boolean, ByVal dSetAgentes As DataSet, ByVal iVisadoTramite As ComponentesDeServidor.Constantes.tiposTramite) As DataTable
        Dim sSIFsfuncionesTortafen As String = ""
        Try
            Dim dtFunciones As DataTable
            dtFunciones = GetFuncionesCarpeta(iIdGrupoDocumental, iIdDocumentacion, bModificado)
            GetFuncionesCarpetaExcepciones(dtFunciones, dSetAgentes.Tables("Colegiados"), iVisadoTramite)
            Return dtFunciones
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Joins role names for display. The first row's name is written whatever its firma, and each
    ''' later row is appended with " | " only when its firma equals FirmaObligatoria; rows with
    ''' other values are left out. For rows A, B and C where B is FirmaObligatoria and C has another
    ''' value, the result is "A | B". An empty table yields "-".
    ''' </summary>
    Private Function MuestraFuncionesCarpetaDescripcion(ByVal dTableFirmaFuncionesRequeridasCarpeta As DataTable, ByVal bModificado As Boolean, ByVal iRequiereFirmaTortafen As Integer) As String
        Dim dr As DataRow
        Dim sFunciones As String = ""
        Try
            If dTableFirmaFuncionesRequeridasCarpeta.Rows.Count > 0 Then
                For Each dr In dTableFirmaFuncionesRequeridasCarpeta.Rows
                    If sFunciones <> "" Then
                        Select Case dr.Item("firma")
                            Case TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria
                                sFunciones = sFunciones & " | " & dr("Nombre")
                            Case TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria
                                If bModificado = False Then
                                    sFunciones = sFunciones & ", " & dr("Nombre")
                                Else
                                    sFunciones = sFunciones & "  | " & dr("Nombre")
                                End If
                            Case TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria
                                'anyadir 20/02/2014
                                sFunciones = sFunciones & ", " & dr("Nombre")
                        End Select
                    Else
                        ' The first name gets no separator; sFunciones is empty only until this
                        ' first append.
                        sFunciones = sFunciones & dr("Nombre")
                    End If

                Next
            Else
                sFunciones = "-"
            End If
            'por si hubiera 1 y en otro sitio 2 que se borre ese 1 de resto de tortafen

            If iRequiereFirmaTortafen = 1 Then
                ' Only the value 1 adds the TORTAFEN text. The "-" placeholder is dropped
                ' first, so an empty list produces " TORTAFEN " followed by the resource text,
                ' with a leading space.
                If sFunciones = "-" Then
                    sFunciones = ""
                End If
                sFunciones = sFunciones & " TORTAFEN " & Generic.Resources.ResourcesPool.GetString("TextColexioEmisorCopiaAutenticada")
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
        ' The result is returned after the Try, so it reflects only a completed run; any failure
        ' leaves through the rethrow instead.
        Return sFunciones
    End Function

End Class
