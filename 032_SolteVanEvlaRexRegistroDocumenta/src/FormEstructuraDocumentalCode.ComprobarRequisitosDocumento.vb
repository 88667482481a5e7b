' Validates a document-structure tree before a complete submission. It checks that required
' folders hold files, that files have their required signatures, that signing members, owners and
' encargantes exist, that digital signatures and the single-PDF rule hold for documents passing
' CompruebaEsDocumentoTipoCertificadoFinalObra, and that every file path exists on disk. Each
' check reads per-node attributes through ObtenerValorAtributoEnNodo keyed by TipoAtributos and
' branches on the node's TipoNodo, recursing through TreeNode children. The "Mostrar" functions
' first run a recursive collector that fills an ArrayList, then uncheck the
' m_frm.m_MenuEnvioCompleto item and show the error. Every method lets LogSavedException pass
' through unchanged and logs any other exception remotely before replacing it with a new
' LogSavedException, so one failure is logged once however deep the recursion.
Option Strict Off
Option Explicit On

Imports Gui.Forms
Imports Generic
Imports System.Configuration
Imports System.IO
Imports Generic.Log
Imports System.Data.SqlClient
Imports Syncfusion.Windows.Forms.Grid
Imports GIS = SolteVan.EvlaRex.InformesEImpresion
Imports VNetDocumentation_Client
Imports VNetDocumentation_Client.ServiceClient
Imports Generic.Security.Authentication.Client
Imports Generic.DataManager


Partial Public Class FormEstructuraDocumentalCode

#Region " Variables globales de clase "

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Devuelve el id de la versión vigente para una rama dado un dataset de expediente y una fecha
    ''' </summary>
    ''' <param name="iIdRama"></param>
    ''' <param name="dtFecha"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ObtenerVersionVigenteDeRamaenFecha(ByVal iIdRama As Integer, ByVal dtFecha As DateTime) As Integer
        ' Scans every row of m_dSetExpediente's "VersionesTrabajoProfesional" table without
        ' stopping early, so when several rows match, the last one in table order wins. When no
        ' row matches, the function returns the Integer default 0. The Finally block resets
        ' m_frm's cursor on every exit, including after an exception.
        Try
            For Each dr As Data.DataRow In m_dSetExpediente.Tables("VersionesTrabajoProfesional").Rows
                ' The date range is inclusive at both ends, and a DBNull fecha_final means the
                ' version has no end. AndAlso keeps fecha_final from being compared while it is
                ' DBNull. For example, a row starting on day 10 with no end date matches any
                ' dtFecha from day 10 onward. Option Strict Off makes these comparisons late-bound
                ' on the Object column values.
                If iIdRama = dr("id_rama") AndAlso dr("fecha_inicial") <= dtFecha AndAlso ((Not dr("fecha_final") Is DBNull.Value AndAlso dr("fecha_final") >= dtFecha) OrElse dr("fecha_final") Is DBNull.Value) Then
                    ObtenerVersionVigenteDeRamaenFecha = CInt(dr("id_version"))
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any Documento at or below the node contains a Fichero node. Carpeta and
    ''' Expediente nodes recurse into their direct children and stop at the first True. Any other
    ''' node type leaves the default False.
    ''' </summary>
    Private Function HayNodosArchivosHijo(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Dim tNode As TreeNode
        Dim i As Integer
        Try
            HayNodosArchivosHijo = False
            Dim oEstructuraDocumental As New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
            Select Case CType(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo), TipoNodo)
                Case TipoNodo.Carpeta, TipoNodo.Expediente
                    For i = 0 To tNodeSeleccionado.Nodes.Count - 1
                        tNode = tNodeSeleccionado.Nodes(i)
                        If HayNodosArchivosHijo(tNode) Then
                            Return True
                        End If
                    Next
                ' A Documento's file nodes may not be in the tree yet. Its structure is fetched
                ' from the server and inserted before bDocumentoConArchivos searches it.
                Case TipoNodo.Documento
                    Dim iIdExpediente As Integer
                    Dim iIdDocumento As Integer
                    tNode = tNodeSeleccionado
                    iIdExpediente = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdExpediente), Integer)
                    iIdDocumento = CType(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento), Integer)

                    Dim dsEstructuraDoc As DataSet = oEstructuraDocumental.DameEstructura(iIdExpediente, iIdDocumento, Resources.ResourcesPool.ActualLanguage)

                    If m_frm.ObtenerValorAtributoEnNodo(tNode, TipoAtributos.DocumentoDescargado) = False Then
                        ' When DocumentoDescargado is False, the first child is removed before the
                        ' real structure is inserted, so it does not sit alongside the loaded
                        ' nodes. A node in that state with no children makes Nodes(0) throw, which
                        ' surfaces as LogSavedException.
                        Dim tNodeTemp As TreeNode = tNode.Nodes(0)
                        tNodeTemp.Remove()
                        InsertarEstructuraEnNodo(dsEstructuraDoc, tNode)
                        ' Marks the node as downloaded so a later call takes the branch that skips
                        ' removing and reinserting the structure.
                        m_frm.AsignarAtributoANodo(tNode, "DocumentoDescargado", TipoAtributos.DocumentoDescargado, False, GetType(Boolean), True)
                        tNode.ExpandAll()
                    End If
                    Return bDocumentoConArchivos(tNode)
            End Select
        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Depth-first search for a Fichero node. A Fichero returns True at once. Any other node scans
    ''' its children in order and stops at the first child that yields True. A node with no children
    ''' returns False. Example: Documento → empty Carpeta A → Carpeta B → Fichero. A returns False,
    ''' B returns True through its Fichero, and the sibling loop ends.
    ''' </summary>
    Private Function bDocumentoConArchivos(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Try

            bDocumentoConArchivos = False
            Select Case CType(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo), TipoNodo)
                Case TipoNodo.Fichero
                    bDocumentoConArchivos = True
                Case Else
                    Dim tNode As TreeNode = tNodeSeleccionado.FirstNode
                    While Not bDocumentoConArchivos AndAlso Not tNode Is Nothing
                        ' With an argument, the function name is a recursive call. Without one, it
                        ' is the result variable read in the While condition.
                        bDocumentoConArchivos = bDocumentoConArchivos(tNode)
                        tNode = tNode.NextNode
                    End While
            End Select

        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Adds to oCarpetas the Text of each Carpeta that allows attaching files, is marked
    ''' DirectorioArchivoRequerido, and has no Fichero anywhere below it. A qualifying folder is not
    ''' descended into, so folders nested inside it are never checked on their own.
    ''' </summary>
    Private Sub bComprobarFicherosRequeridosEnCarpetasDeDocumento(ByVal tNodeSeleccionado As TreeNode, ByRef oCarpetas As ArrayList)
        Dim tNode As TreeNode
        Dim tNodo As TreeNode
        Dim i As Integer
        Dim iTipoNodo As Integer
        Try

            iTipoNodo = CInt(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo))
            ' Nodes with no DirectorioPermiteAnexarArchivos attribute, and nodes of other types,
            ' take the Else branch and are searched through their children.
            If iTipoNodo = TipoNodo.Carpeta AndAlso Not ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.DirectorioPermiteAnexarArchivos) Is Nothing AndAlso ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.DirectorioPermiteAnexarArchivos) Then
                ' And does not short-circuit, so bDocumentoConArchivos runs even when the folder
                ' is not marked as required.
                If ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.DirectorioArchivoRequerido) And Not bDocumentoConArchivos(tNodeSeleccionado) Then

                    ' Names are compared by Text, so two different folders with the same caption
                    ' produce a single entry.
                    If Not oCarpetas.Contains(tNodeSeleccionado.Text) Then oCarpetas.Add(tNodeSeleccionado.Text)

                End If
            Else
                ' Each child is visited through its own recursive call, and each grandchild is
                ' also visited directly by the inner loop. A folder can therefore be reached more
                ' than once, and the Contains check keeps its name from being listed twice.
                tNode = tNodeSeleccionado.FirstNode
                While Not tNode Is Nothing
                    bComprobarFicherosRequeridosEnCarpetasDeDocumento(tNode, oCarpetas)
                    For i = 0 To tNode.Nodes.Count - 1
                        tNodo = tNode.Nodes(i)
                        bComprobarFicherosRequeridosEnCarpetasDeDocumento(tNodo, oCarpetas)
                    Next
                    tNode = tNode.NextNode
                End While
            End If

        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns True, after showing an error, when at least one required folder lacks files. In that
    ''' case the EnvioCompleto menu item is unchecked and left enabled so the user can retry.
    ''' Returns False when nothing is missing, and leaves the menu untouched.
    ''' </summary>
    Private Function bComprobarMostrarSinFicherosRequeridosEnCarpetasDeDocumento(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Dim oCarpetas As New ArrayList
        Dim sMsg As String
        Dim sCarpeta As String
        Try
            bComprobarFicherosRequeridosEnCarpetasDeDocumento(tNodeSeleccionado, oCarpetas)
            If Not oCarpetas Is Nothing AndAlso oCarpetas.Count > 0 Then
                m_frm.m_MenuEnvioCompleto.Checked = False
                m_frm.m_MenuEnvioCompleto.Enabled = True

                ' One folder is appended directly after the resource text. Several folders each
                ' get a "- " line. Example: folders A and B produce the text, a newline, then "-
                ' A" and "- B", each ending in a newline.
                If oCarpetas.Count = 1 Then
                    sMsg = Resources.ResourcesPool.GetString("TextRequiereFicherosEnCarpeta") + vbNewLine & oCarpetas(0)
                Else
                    sMsg = Resources.ResourcesPool.GetString("TextRequiereFicherosEnCarpeta") + vbNewLine
                    For Each sCarpeta In oCarpetas
                        sMsg = sMsg + "- " + sCarpeta + vbNewLine
                    Next
                End If

                WinMsgForm.ShowError(sMsg)
                bComprobarMostrarSinFicherosRequeridosEnCarpetasDeDocumento = True
            Else
                bComprobarMostrarSinFicherosRequeridosEnCarpetasDeDocumento = False
            End If
        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Adds to oArchivos the Text of each Fichero whose FirmaRequeridaCompletada attribute is not
    ''' true. Non-file nodes are searched through their subtree. Duplicate captions are added only
    ''' once.
    ''' </summary>
    Private Sub bComprobarRequisitosFirmaCompletosEnArchivosDeDocumento(ByVal tNodeSeleccionado As TreeNode, ByRef oArchivos As ArrayList)
        Dim tNode As TreeNode
        Dim tNodo As TreeNode
        Dim i As Integer
        Dim iTipoNodo As Integer
        Try

            iTipoNodo = CInt(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo))
            If iTipoNodo = TipoNodo.Fichero Then
                If Not ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.FirmaRequeridaCompletada) Then
                    If Not oArchivos.Contains(tNodeSeleccionado.Text) Then oArchivos.Add(tNodeSeleccionado.Text)
                End If
            Else
                tNode = tNodeSeleccionado
                If Not (iTipoNodo = ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Documento) Then
                    tNode = tNodeSeleccionado.FirstNode
                End If
                ' As in the folder check, each child is visited both by its own recursive call and
                ' by the parent's inner loop over grandchildren. The Contains test keeps repeated
                ' visits from duplicating entries.
                While Not tNode Is Nothing
                    bComprobarRequisitosFirmaCompletosEnArchivosDeDocumento(tNode, oArchivos)
                    For i = 0 To tNode.Nodes.Count - 1
                        tNodo = tNode.Nodes(i)
                        bComprobarRequisitosFirmaCompletosEnArchivosDeDocumento(tNodo, oArchivos)
                    Next
                    tNode = tNode.NextNode
                End While
            End If

        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Has no declared return type, so under Option Strict Off it returns Object holding a Boolean.
    ''' True means at least one file lacks completed signatures. In that case the error has been
    ''' shown and the EnvioCompleto menu item has been unchecked.
    ''' </summary>
    Private Function bComprobarMostrarSinRequisitosFirmaCompletadosEnArchivosDeDocumento(ByVal tNodeSeleccionado As TreeNode)
        Dim oArchivos As New ArrayList
        Dim sMsg As String
        Dim sArchivo As String
        Try

            bComprobarRequisitosFirmaCompletosEnArchivosDeDocumento(tNodeSeleccionado, oArchivos)
            If Not oArchivos Is Nothing AndAlso oArchivos.Count > 0 Then
                m_frm.m_MenuEnvioCompleto.Checked = False
                m_frm.m_MenuEnvioCompleto.Enabled = True

                If oArchivos.Count = 1 Then
                    ' Colons are stripped from the resource text before " incompletas en:" is
                    ' appended, so a resource ending in ":" does not end up with two colons.
                    sMsg = Resources.ResourcesPool.GetString("TextFirmasRequeridas").Replace(":", "") + " incompletas en:" + vbNewLine & oArchivos(0)
                Else
                    sMsg = Resources.ResourcesPool.GetString("TextFirmasRequeridas").Replace(":", "") + " incompletas en:" + vbNewLine
                    For Each sArchivo In oArchivos
                        sMsg = sMsg + "- " + sArchivo + vbNewLine
                    Next
                End If

                WinMsgForm.ShowError(sMsg)
                bComprobarMostrarSinRequisitosFirmaCompletadosEnArchivosDeDocumento = True
            Else
                bComprobarMostrarSinRequisitosFirmaCompletadosEnArchivosDeDocumento = False
            End If

        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Carpeta and Expediente nodes pass only when every direct child passes, and the loop stops at
    ''' the first failure. A container with no children passes. Every other node type, Fichero
    ''' included, is treated as a document: its expediente and documento ids are read and checked.
    ''' </summary>
    Private Function CompruebaColegiadosDocumento(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim tNodeDoc As TreeNode
        Dim i As Integer
        Try
            CompruebaColegiadosDocumento = True
            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento

            Select Case CType(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo), TipoNodo)
                Case TipoNodo.Carpeta, TipoNodo.Expediente
                    CompruebaColegiadosDocumento = True
                    For i = 0 To tNodeSeleccionado.Nodes.Count - 1
                        tNodeDoc = tNodeSeleccionado.Nodes(i)
                        If Not CompruebaColegiadosDocumento(tNodeDoc) Then
                            CompruebaColegiadosDocumento = False
                            Exit For
                        End If
                    Next
                Case Else
                    Dim iIdExp As Integer
                    Dim iIdDoc As Integer
                    tNodeDoc = tNodeSeleccionado
                    iIdExp = CType(ObtenerValorAtributoEnNodo(tNodeDoc, TipoAtributos.IdExpediente), Integer)
                    iIdDoc = CType(ObtenerValorAtributoEnNodo(tNodeDoc, TipoAtributos.IdDocumento), Integer)

                    ' The node fails when the first element returned by
                    ' sDameColegiadosEnDocumentoQueFirman is empty. Nothing is passed as the third
                    ' argument.
                    If sDameColegiadosEnDocumentoQueFirman(iIdExp, iIdDoc, Nothing)(0) = "" Then
                        CompruebaColegiadosDocumento = False
                    End If
            End Select

        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function



    ''' <summary>
    ''' Returns True only when the server returns at least one row, the first row's id_documento
    ''' differs from this document's id, and that row's enviocompleto is 0. Only the first row is
    ''' examined. Otherwise the function falls through and returns the Boolean default, False.
    ''' </summary>
    Private Function CompruebaEncomendasAnterioresSinPreparar(ByVal tNodeDoc As TreeNode) As Boolean
        Dim dsEncoPendiente As DataSet
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Try
            Dim iIdExp As Integer = CType(ObtenerValorAtributoEnNodo(tNodeDoc, TipoAtributos.IdExpediente), Integer)
            Dim iIdDoc As Integer = CType(ObtenerValorAtributoEnNodo(tNodeDoc, TipoAtributos.IdDocumento), Integer)
            dsEncoPendiente = oDocumento.DameDocumentoEncomendaDeDocumento(Nothing, iIdExp, iIdDoc)
            If dsEncoPendiente.Tables(0).Rows.Count > 0 AndAlso dsEncoPendiente.Tables(0).Rows(0).Item("id_documento") <> iIdDoc AndAlso dsEncoPendiente.Tables(0).Rows(0).Item("enviocompleto") = 0 Then
                Return True
            End If
        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Follows the same pattern as CompruebaColegiadosDocumento. Containers pass only if all
    ''' children pass, and the first failing child stops the loop. Any other node's result comes
    ''' from bHayColegiadosPropietariosEnDocumento for its ids.
    ''' </summary>
    Private Function CompruebaColegiadosPropietariosEnDocumento(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim tNodeDoc As TreeNode
        Dim i As Integer
        Try
            CompruebaColegiadosPropietariosEnDocumento = True
            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento

            Select Case CType(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo), TipoNodo)
                Case TipoNodo.Carpeta, TipoNodo.Expediente
                    CompruebaColegiadosPropietariosEnDocumento = True
                    For i = 0 To tNodeSeleccionado.Nodes.Count - 1
                        tNodeDoc = tNodeSeleccionado.Nodes(i)
                        If Not CompruebaColegiadosPropietariosEnDocumento(tNodeDoc) Then
                            CompruebaColegiadosPropietariosEnDocumento = False
                            Exit For
                        End If
                    Next
                Case Else
                    Dim iIdExp As Integer
                    Dim iIdDoc As Integer
                    tNodeDoc = tNodeSeleccionado
                    iIdExp = CType(ObtenerValorAtributoEnNodo(tNodeDoc, TipoAtributos.IdExpediente), Integer)
                    iIdDoc = CType(ObtenerValorAtributoEnNodo(tNodeDoc, TipoAtributos.IdDocumento), Integer)

                    CompruebaColegiadosPropietariosEnDocumento = bHayColegiadosPropietariosEnDocumento(iIdExp, iIdDoc)
            End Select

        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Follows the same container recursion as the other checks. A non-container node fails when
    ''' the first table returned by DameEncargantesDeDocumento has no rows.
    ''' </summary>
    Private Function CompruebaEncargantesDocumento(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim tNodeDoc As TreeNode
        Dim i As Integer
        Try
            CompruebaEncargantesDocumento = True
            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento

            Select Case CType(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo), TipoNodo)
                Case TipoNodo.Carpeta, TipoNodo.Expediente
                    CompruebaEncargantesDocumento = True
                    For i = 0 To tNodeSeleccionado.Nodes.Count - 1
                        tNodeDoc = tNodeSeleccionado.Nodes(i)
                        If Not CompruebaEncargantesDocumento(tNodeDoc) Then
                            CompruebaEncargantesDocumento = False
                            Exit For
                        End If
                    Next
                Case Else
                    Dim iIdExp As Integer
                    Dim iIdDoc As Integer
                    tNodeDoc = tNodeSeleccionado
                    iIdExp = CType(ObtenerValorAtributoEnNodo(tNodeDoc, TipoAtributos.IdExpediente), Integer)
                    iIdDoc = CType(ObtenerValorAtributoEnNodo(tNodeDoc, TipoAtributos.IdDocumento), Integer)

                    If oDocumento.DameEncargantesDeDocumento(iIdExp, iIdDoc).Tables(0).Rows.Count = 0 Then
                        CompruebaEncargantesDocumento = False
                    End If
            End Select


        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns False as soon as a rule fails. The first check applies to Carpeta or Documento nodes
    ''' that pass CompruebaEsDocumentoTipoCertificadoFinalObra, whose EstructuraIdDocumentacion is
    ''' neither 8 nor -1, and whose DirectorioArchivoRequerido is 1: these must have exactly one
    ''' child. Fichero nodes are then delegated to bFicheroFirmadoPorTodos, and every other node
    ''' checks its children until one fails.
    ''' </summary>
    Private Function bCompruebaFirmasDigitales(ByVal tNodeSeleccionado As TreeNode) As Boolean
        Dim tNode As TreeNode
        Dim iTipoNodo As Integer
        Try
            bCompruebaFirmasDigitales = True
            iTipoNodo = CInt(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.TipoNodo))

            ' And and Or do not short-circuit, so CompruebaEsDocumentoTipoCertificadoFinalObra is
            ' evaluated for every node type, Fichero included.
            If (ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CType(ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.IdTipoTituloDocumento), Integer))) _
                And (iTipoNodo = TipoNodo.Carpeta Or iTipoNodo = TipoNodo.Documento) Then
                If ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.EstructuraIdDocumentacion) <> 8 Then
                    If ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.EstructuraIdDocumentacion) <> -1 Then
                        If ObtenerValorAtributoEnNodo(tNodeSeleccionado, TipoAtributos.DirectorioArchivoRequerido) = 1 Then
                            ' Zero children and more than one child each show their own message.
                            ' Example: a required folder with two files shows the "único .pdf"
                            ' message and sets the result to False, so the child loop below never
                            ' runs.
                            If tNodeSeleccionado.Nodes.Count = 0 Then
                                WinMsgForm.ShowMsg(tNodeSeleccionado.Text + " necesita un .pdf")
                                bCompruebaFirmasDigitales = False
                            End If

                            If tNodeSeleccionado.Nodes.Count > 1 Then
                                WinMsgForm.ShowMsg(tNodeSeleccionado.Text + " necesita un único .pdf")
                                bCompruebaFirmasDigitales = False
                            End If
                        End If

                    End If
                End If


            End If

            ' For a Fichero, the parent's EstructuraIdDocumentacion decides whether signatures are
            ' verified, so a Fichero node must have a parent. A Fichero whose parent has 8 or -1
            ' takes the Else branch and only walks its own children.
            If iTipoNodo = TipoNodo.Fichero AndAlso ObtenerValorAtributoEnNodo(tNodeSeleccionado.Parent, TipoAtributos.EstructuraIdDocumentacion) <> 8 AndAlso ObtenerValorAtributoEnNodo(tNodeSeleccionado.Parent, TipoAtributos.EstructuraIdDocumentacion) <> -1 Then
                bCompruebaFirmasDigitales = bFicheroFirmadoPorTodos(tNodeSeleccionado, True)
            Else
                tNode = tNodeSeleccionado.FirstNode
                ' The loop stops at the first child that fails. The extra error is shown only when
                ' that child is a Fichero already marked FirmaRequeridaCompletada.
                While bCompruebaFirmasDigitales AndAlso Not tNode Is Nothing
                    bCompruebaFirmasDigitales = bCompruebaFirmasDigitales(tNode)
                    'Si pasamos de aqui es que ya no hay firma válida: mostramos error
                    If Not bCompruebaFirmasDigitales AndAlso _
                        ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero AndAlso _
                        ObtenerValorAtributoEnNodo(tNode, TipoAtributos.FirmaRequeridaCompletada) Then
                        Gui.Forms.WinMsgForm.ShowError(tNode.Text & ":" + vbCrLf + " " + _
                                                    Resources.ResourcesPool.GetString("TextMessageFirmaNoEvaluableEnArchivo"))
                    End If
                    tNode = tNode.NextNode
                End While
            End If
        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Walks the whole subtree and returns True if any Fichero's file is missing on disk. Each
    ''' file's full path combines the KEY_DIRECTORIO_BASE_REMOTO application setting with the path
    ''' from DameRutaDeArchivo. iContador is ByRef, so the count of files seen accumulates across
    ''' all recursive calls and drives the progress bar against iNSteps. Example: three files with
    ''' the second missing, counted 1, 2, 3, returns True.
    ''' </summary>
    Private Function ComprobacionDeRutasinvalidasEnArbol(ByVal tNode As TreeNode, ByVal iNSteps As Integer, ByRef iContador As Integer) As Boolean
        Dim oEstructuraDoc As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim dsEstructuraDoc As DataSet
        Dim dr As DataRow
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim iIdEstructura As Integer
        Dim sRuta As String
        Dim bOk As Boolean
        Dim sRutaCompleta As String
        Dim tNodeTemp As TreeNode
        Try
            oEstructuraDoc = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental


            ' Ids and structure are read for every node, but they are used only when the node is a
            ' Fichero.
            iIdDocumento = CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdDocumento))
            iIdExpediente = CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.IdExpediente))

            iIdEstructura = CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.EstructuraIdEstructura))
            If CInt(ObtenerValorAtributoEnNodo(tNode, TipoAtributos.TipoNodo)) = TipoNodo.Fichero Then


                sRutaCompleta = Path.Combine(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO), _
                                             oEstructuraDoc.DameRutaDeArchivo(iIdExpediente, iIdDocumento, iIdEstructura))

                ' The counter advances once per file before the existence check, so the progress
                ' bar moves whether or not the file is found.
                iContador = iContador + 1
                ActualizaBarraProgreso(iNSteps, iContador, False)

                If Not File.Exists(sRutaCompleta) Then
                    bOk = True
                    ' The layout is suspended while the missing file is coloured red, the selected
                    ' node is flagged EnvioCompleto, and the file is marked RutaInvalida.
                    m_frm.treeEstructura.SuspendLayout()
                    tNode.ForeColor = Color.Red

                    AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Boolean), False)
                    AsignarAtributoANodo(tNode, "RutaInvalida", TipoAtributos.ArchivoRutaInvalida, False, GetType(Boolean), True)
                    m_frm.treeEstructura.ResumeLayout(True)
                Else
                    ' A file that exists has its RutaInvalida flag cleared.
                    AsignarAtributoANodo(tNode, "RutaInvalida", TipoAtributos.ArchivoRutaInvalida, False, GetType(Boolean), False)
                End If
            End If

            ' Every child is visited even after a missing file is found, so all invalid paths are
            ' marked in one pass and the counter reaches the full file count.
            For Each tNodeTemp In tNode.Nodes
                If ComprobacionDeRutasinvalidasEnArbol(tNodeTemp, iNSteps, iContador) Then
                    bOk = True
                End If
            Next

            Return bOk
        Catch lex As LogSavedException
            ' On any failure, the selected node's EnvioCompleto attribute is set before the
            ' exception propagates, the same as when a file is missing.
            AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Boolean), False)
            Throw lex
        Catch ex As Exception
            AsignarAtributoANodo(m_frm.treeEstructura.SelectedNode, "EnvioCompleto", TipoAtributos.EnvioCompleto, True, GetType(Boolean), False)
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oEstructuraDoc = Nothing
        End Try

    End Function

#End Region

End Class
