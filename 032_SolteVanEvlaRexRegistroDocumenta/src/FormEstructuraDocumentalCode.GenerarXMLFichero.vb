' Turns the attributes stored on a tree node into an XML "Archivo" element string, and handles the
' structure form's UI reactions: toggling history mode, opening the document, encargo and
' expediente forms, refreshing the file list view and updating the context menus. Node attributes
' are always read through ObtenerValorAtributoEnNodo, and signature rows become one escaped
' FIRMASNUEVAS attribute through CrearAtributoXmlFirmasNuevas and EscaparValorAtributo. State
' shared with the form goes through m_frm, mainly the flags m_bIgnorarEvento,
' m_bCambiosEstructuraDocumental and bModoHistorico. Every method logs an unexpected exception
' remotely and rethrows it as LogSavedException, while an incoming LogSavedException passes
' through untouched, so each failure is logged once.
#Region " Imports "

Imports System.Windows.Forms
Imports Generic.Resources.ResourcesPool
Imports Gui.Forms
Imports System.IO
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TipoDeOperacionGestorDeColas
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes.Errores
Imports SolteVan.EvlaRex.Seguridad.FormEncargoSeg
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Security
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos
Imports System.Xml
Imports System.Text
Imports Generic.Resources
Imports MRG.Controls.UI

#End Region

''' -----------------------------------------------------------------------------
''' Class	: FormEstructuraDocumentalCode
''' -----------------------------------------------------------------------------
''' <summary>
''' Herramienta para la gestión de la estructura documental.
''' </summary>
Partial Public Class FormEstructuraDocumentalCode

#Region " Atributos "

#End Region

#Region " Metodos "

    ''' <summary>
    ''' Builds the opening tag attribute by attribute, then a TITULO child holding the node text,
    ''' then the closing tag. An example of the shape is &lt;Archivo ID="5"  IDFICHEROCLIENTE="x"
    ''' TIPO="3" ENVIOCOMPLETO="0"
    ''' ...&gt;&lt;TITULO&gt;&lt;![CDATA[text]]&gt;&lt;/TITULO&gt;&lt;/Archivo&gt;. Only the
    ''' FIRMASNUEVAS values pass through EscaparValorAtributo; every other value is concatenated as
    ''' returned by the node lookup.
    ''' </summary>
    Friend Function GenerarXMLFichero(ByVal oNodo As TreeNode) As String
        Dim sCabeceraFich As String
        Dim sCierreFich As String
        Dim sXMLFich As String
        Try
            sCabeceraFich = "<Archivo"
            Dim id As Object = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructura)
            ' ID is the only attribute left out when its value is missing. The others are always
            ' written, with a default or an empty value.
            If Not id Is Nothing Then
                sCabeceraFich &= " ID=""" & id & """ "
            End If
            ' If the lookup returns Nothing, the & concatenation yields an empty value,
            ' IDFICHEROCLIENTE="".
            sCabeceraFich &= " IDFICHEROCLIENTE=""" & ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ArchivoIdCliente) & """ "
            Dim idTipoEstructura As TiposEstructuras = CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdTipoEstructura), TiposEstructuras)
            ' In VB, concatenating an enum gives its underlying number, so TIPO holds a numeric
            ' string, not the member name.
            sCabeceraFich += " TIPO=""" & idTipoEstructura & """ "
            Dim oEnvioCompleto As Object = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EnvioCompleto)
            ' A missing attribute counts as false, so ENVIOCOMPLETO is "1" only when the value
            ' exists and converts to True. There is no leading space here because the TIPO append
            ' already ends with one.
            If Not oEnvioCompleto Is Nothing AndAlso CBool(oEnvioCompleto) = True Then
                sCabeceraFich += "ENVIOCOMPLETO=""1"""
            Else
                sCabeceraFich += "ENVIOCOMPLETO=""0"""
            End If

            sCabeceraFich += " CREARIDARCHIVO="""
            ' CREARIDARCHIVO is "True" only when both conditions hold: the upload flag is True and
            ' Formato equals 2. These comparisons on Object values are resolved late-bound at run
            ' time.
            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ArchivoSubirAServidor) = True AndAlso ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.Formato) = 2 Then
                sCabeceraFich += "True"""
            Else
                sCabeceraFich += "False"""
            End If
            Dim oFirmasDigitales As Object = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.FirmasDigitales)
            Dim oIdElementoFirmado As Object = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ArchivoIdElementoFirmado)
            ' With digital signatures present, FIRMAARCHIVO is written, and IDELEMENTOFIRMADO is
            ' written too when the signed-element id is neither Nothing nor DBNull.
            If Not oFirmasDigitales Is Nothing Then
                Dim oFirmas As String = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.FirmasDigitales)
                sCabeceraFich += " FIRMAARCHIVO=""" & oFirmas & """"
                Dim idElementoFirmado As Integer
                If oIdElementoFirmado IsNot Nothing AndAlso oIdElementoFirmado IsNot DBNull.Value Then
                    idElementoFirmado = CInt(oIdElementoFirmado)
                    sCabeceraFich += " IDELEMENTOFIRMADO=""" & idElementoFirmado.ToString() & """"
                End If
            End If

            ' Lo marcamos como verificado en el inicio

            If ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ArchivoEstatusVerificado) Is Nothing Then
                sCabeceraFich += " VERIFICADO=""0"""
            Else
                sCabeceraFich &= " VERIFICADO=""" & ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ArchivoEstatusVerificado) & """"
            End If

            Dim oTipoFirma As Object = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.TipoFirma)
            ' A missing TipoFirma is treated as PorFuera. That branch writes only TIPOFIRMA and no
            ' FIRMASNUEVAS attribute.
            If oTipoFirma Is Nothing OrElse oTipoFirma = TiposFirma.PorFuera Then
                sCabeceraFich += " TIPOFIRMA=""" & TiposFirma.PorFuera & """"
            Else
                ' IDELEMENTOFIRMADO is added here only when the FirmasDigitales branch above did
                ' not run. This keeps the attribute from appearing twice, which XML does not allow
                ' within one element.
                If oFirmasDigitales Is Nothing AndAlso oIdElementoFirmado IsNot Nothing Then
                    If oIdElementoFirmado IsNot DBNull.Value Then
                        Dim idElementoFirmado As Integer = CInt(oIdElementoFirmado)
                        sCabeceraFich += " IDELEMENTOFIRMADO=""" & idElementoFirmado.ToString() & """"
                    End If
                End If
                sCabeceraFich &= " TIPOFIRMA=""" & oTipoFirma & """"
                ' Appends the FIRMASNUEVAS attribute, or nothing at all when the node has no
                ' signature-data table.
                sCabeceraFich += CrearAtributoXmlFirmasNuevas(oNodo)
            End If

            ' Each numeric field defaults to 0 and keeps that value whenever its attribute is
            ' DBNull.
            Dim iOrden As Integer = 0
            Dim nEstructuraIdEstructuraOriginal As Integer = 0
            Dim nEstructuraIdEstructuraOriginalEnEntregaActual As Integer = 0
            Dim nImportadaVersionProcedencia As Integer = 0
            Dim aEstructurasAnteriores() As String = Nothing
            Dim nTipoAccion As TiposAcciones
            Dim nIdFase As Integer = 0

            ' These checks test only for DBNull. A Nothing result passes the check and converts to
            ' 0, because CInt(Nothing) and CType(Nothing, enum) both give zero in VB.
            If Not ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.Orden) Is DBNull.Value Then
                iOrden = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.Orden))
            End If

            If Not ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructuraOriginal) Is DBNull.Value Then
                nEstructuraIdEstructuraOriginal = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructuraOriginal))
            End If

            If Not ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructuraOriginalEnEntregaActual) Is DBNull.Value Then
                nEstructuraIdEstructuraOriginalEnEntregaActual = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdEstructuraOriginalEnEntregaActual))
            End If

            ' This attribute is checked for Nothing rather than DBNull, because it holds a String
            ' array.
            If Not ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructurasIdsEstructurasAnteriores) Is Nothing Then
                aEstructurasAnteriores = CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructurasIdsEstructurasAnteriores), String())
            End If

            If Not ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdTipoAccion) Is DBNull.Value Then
                nTipoAccion = CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdTipoAccion), TiposAcciones)
            End If

            If Not ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ImportadaVersionProcedencia) Is DBNull.Value Then
                nImportadaVersionProcedencia = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.ImportadaVersionProcedencia))
            End If

            If Not ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdFase) Is DBNull.Value Then
                nIdFase = CInt(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.EstructuraIdFase))
            End If


            sCabeceraFich += " ORDEN=""" & iOrden & """"

            sCabeceraFich += " IDESTRUCTURAORIGINAL=""" & nEstructuraIdEstructuraOriginal & """"
            sCabeceraFich += " IDESTRUCTURAORIGINALENENTREGAACTUAL=""" & nEstructuraIdEstructuraOriginalEnEntregaActual & """"


            sCabeceraFich += " IMPORTADAVERSIONPROCEDENCIA=""" & nImportadaVersionProcedencia & """"
            ' Each earlier structure id becomes its own numbered attribute. For example,
            ' {"12","40"} yields IDESTRUCTURAANTERIOR0="12" IDESTRUCTURAANTERIOR1="40".
            If Not aEstructurasAnteriores Is Nothing Then
                Dim i As Integer
                For i = 0 To aEstructurasAnteriores.Length - 1
                    sCabeceraFich += " IDESTRUCTURAANTERIOR" & i.ToString() & "=""" & aEstructurasAnteriores(i) & """"

                Next
            End If

            ' nTipoAccion stays at the enum's zero value when the attribute is DBNull, so
            ' IDTIPOACCION="0".
            sCabeceraFich += " IDTIPOACCION=""" & nTipoAccion & """"
            sCabeceraFich += " IDFASE=""" & nIdFase & """"
            sCabeceraFich += ">"
            '-- Fin de cabecera ----------------------------------------

            Dim sCabeceraDocumento As String = ""
            Dim sContenidoNodo As String = ""

            ' The node text goes inside CDATA, so characters such as < and & in the title need no
            ' entity escaping.
            sContenidoNodo = "<TITULO><![CDATA[" & oNodo.Text & "]]></TITULO>"

            ' generamos título del documento
            sCabeceraDocumento = sContenidoNodo

            sCierreFich = "</Archivo>"

            ' sXMLFich is assigned only on success. Every catch branch throws, so the Return below
            ' never runs with an unassigned value.
            sXMLFich = sCabeceraFich & sCabeceraDocumento & sCierreFich
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return sXMLFich

    End Function
    ''' <summary>
    ''' Returns the signature rows as XML elements produced by dTableToStringAsXml. Returns "" when
    ''' the node has no DataTable under DatosFirmasArchivo.
    ''' </summary>
    Private Function CrearNodoXmlFirmasNuevas(ByVal oNodo As TreeNode) As String
        Try
            Dim dtFirmasNuevas As DataTable = CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DatosFirmasArchivo), DataTable)
            If Not dtFirmasNuevas Is Nothing Then
                Return dTableToStringAsXml(dtFirmasNuevas)
            End If
            Return ""
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns an empty string when the node has no signature table, so the caller appends nothing.
    ''' For each row, it writes nine columns in fixed order, each escaped and followed by "$",
    ''' except the last, which is followed by "|". An empty table gives  FIRMASNUEVAS ="".
    ''' </summary>
    Private Function CrearAtributoXmlFirmasNuevas(ByVal oNodo As TreeNode) As String
        Dim sTextoXml = ""
        Try
            Dim dtFirmasNuevas As DataTable = CType(ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.DatosFirmasArchivo), DataTable)
            If Not dtFirmasNuevas Is Nothing Then
                ' The space before "=" is allowed by XML, so the attribute still parses.
                sTextoXml += " FIRMASNUEVAS ="""
                For Each oRowFirma As DataRow In dtFirmasNuevas.Rows
                    ' Each value is escaped so that quotes, <, > and & inside a field cannot end
                    ' the attribute or break the tag. The column names must exist in the table, or
                    ' the row indexer throws.
                    sTextoXml &= EscaparValorAtributo(oRowFirma("IdEntidad")) & "$"
                    sTextoXml &= EscaparValorAtributo(oRowFirma("CA")) & "$"
                    sTextoXml &= EscaparValorAtributo(oRowFirma("NumeroSerie")) & "$"
                    sTextoXml &= EscaparValorAtributo(oRowFirma("FechaFirma")) & "$"
                    sTextoXml &= EscaparValorAtributo(oRowFirma("NifEnArchivo")) & "$"
                    sTextoXml &= EscaparValorAtributo(oRowFirma("NombreEnArchivo")) & "$"
                    sTextoXml &= EscaparValorAtributo(oRowFirma("NombreCaEnArchivo")) & "$"
                    sTextoXml &= EscaparValorAtributo(oRowFirma("FechaInicioValidezCertificado")) & "$"
                    sTextoXml &= EscaparValorAtributo(oRowFirma("FechaFinValidezCertificado")) & "|"
                Next
                ' Removes the "|" after the last row, when there is at least one row. For
                ' example, two rows give "f1$...$f9|g1$...$g9", with nine "$"-joined fields
                ' per row.
                If dtFirmasNuevas.Rows.Count > 0 Then sTextoXml = sTextoXml.Substring(0, sTextoXml.Length - 1)
                ' Closes the attribute's quote only after the trailing "|" has been removed.
                sTextoXml += """"
            End If
            Return sTextoXml
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Concatenating with "" turns Nothing into an empty string before escaping.
    ''' SecurityElement.Escape replaces &lt;, &gt;, ", ' and &amp; with their XML entities, so
    ''' "a&amp;b" becomes "a&amp;amp;b".
    ''' </summary>
    Private Function EscaparValorAtributo(ByVal oValor As Object) As String
        Return System.Security.SecurityElement.Escape(CStr(oValor & ""))
    End Function

    ''' <summary>
    ''' Función que pasa un datatable a un string en formato xml
    ''' </summary>
    ''' <param name="dt">Datatable de entrada</param>
    ''' <returns>string en formato xml</returns>
    Function dTableToStringAsXml(ByVal dt As DataTable) As String
        Try
            Dim writer As StringWriter = New StringWriter()
            'XmlWriteMode.WriteSchema Escribe el resultado en formato XML, incluido el XML inline de ADO.NET o el XSD (esquema XML).
            'XmlWriteMode.IgnoreSchema Escribe sólo datos como XML, sin respetar el esquema actual en el DataSet.
            'XmlWriteMode.DiffGram  Escribe el DataSet completo en formato DiffGram ADO.NET.
            dt.WriteXml(writer, XmlWriteMode.IgnoreSchema)
            'respuesta
            Dim sRespuesta As String = writer.ToString()
            sRespuesta = sRespuesta.Replace("<DocumentElement>", "")
            sRespuesta = sRespuesta.Replace("</DocumentElement>", "")
            Return sRespuesta
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Does nothing while m_bIgnorarEvento is set, so code that changes the checkbox itself can
    ''' suppress this handler. The steps run in order: prompt to save, set mode flag, reload the
    ''' tree, sort it, refresh the list, then set the save button. The cursor goes back to Default
    ''' on the normal path and in both catch branches.
    ''' </summary>
    Friend Sub chkHistorico_CheckedChanged()
        Try
            If Not m_frm.m_bIgnorarEvento Then
                ' Resets the thematic filter date to tomorrow's date, as a short date string
                ' without the time part, every time the checkbox changes.
                m_dtFechaFiltroDocTematica = Now.AddDays(1).ToShortDateString()
                If m_frm.chkHistorico.Checked Then
                    '-- Primero miramos si hay cambios y preguntamos si se graban.
                    If m_frm.m_bCambiosEstructuraDocumental And (Not m_frm.bModoVistatematica) Then
                        If (WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextGuardarCambiosPreHistorico"), MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes) Then
                            m_frm.Refresh()
                            buttonGuardar_Click()
                        End If
                        m_frm.m_bCambiosEstructuraDocumental = False
                    End If
                End If
                ' The mode flag is set only after the optional save, so buttonGuardar_Click still
                ' runs in the previous mode.
                m_frm.bModoHistorico = m_frm.chkHistorico.Checked
                '-- Recargar el estado de los botones.
                m_frm.Refresh()
                m_frm.Cursor = Cursors.WaitCursor

                '-- Vaciar los nodos del estado anterior y recargar aquellos almacenados en la cache en el estado actual.
                InicializarEstructura()
                ' A new CustomNodeSorter is assigned after the reload and Sort is then called, so
                ' the freshly loaded nodes are ordered by that comparer.
                m_frm.treeEstructura.TreeViewNodeSorter = New CustomNodeSorter()
                m_frm.treeEstructura.Sort()

                ActualizarListView()

                '-- Activar o desactivar el botón guardar.
                If m_frm.bModoHistorico Then
                    m_frm.buttonGuardar.Enabled = False
                Else
                    m_frm.buttonGuardar.Enabled = True
                End If
                m_frm.Cursor = Cursors.Default
            End If
        Catch ex As Log.LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Manejador Click del botón Ir al documento
    ''' </summary>
    ''' <remarks>
    ''' Fecha de creación: 30/07/2009
    ''' </remarks>
    Friend Sub m_MenuIrADocumento_Click()
        Try
            ' A missing document id converts to 0, so the > 0 check opens no form when the node
            ' has no document.
            Dim iIdDocumento As Integer = CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), Integer)
            If iIdDocumento > 0 Then
                Dim oSinArq As New FormDocumentos(m_frm.m_iIdExpediente, iIdDocumento)
                m_frm.MostrarFormulario(oSinArq)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Manejador Click del botón Ir al encargo
    ''' </summary>
    Friend Sub m_MenuIraEncargo_Click()
        Try
            ' Reads IdDocEncomenda through the form's own ObtenerValorAtributoEnNodo. A missing or
            ' zero id opens nothing.
            Dim iIdDocumentoEn As Integer = CType(m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocEncomenda), Integer)
            If iIdDocumentoEn > 0 Then
                Dim oDocs As New FormDocumentos(m_frm.m_iIdExpediente, iIdDocumentoEn)
                m_frm.MostrarFormulario(oDocs)
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Manejador Click del boton Ir a Expediente
    ''' </summary>
    ''' <remarks>
    ''' Fecha de creación: 15/04/2011
    ''' </remarks>
    Friend Sub m_MenuIrAExpediente_Click()
        Try
            ' Needs no tree selection: it always opens the expediente held in
            ' m_frm.m_iIdExpediente.
            Dim oExped As New FormExpediente(m_frm.m_iIdExpediente)
            m_frm.MostrarFormulario(oExped)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza los contenidos de ListView de los archivos
    ''' </summary>
    ''' <remarks>
    ''' Fecha de creación: 29/01/2010
    ''' </remarks>
    Friend Sub ActualizarListView()
        Try
            ' Delegates to the overload, passing False for bPintarArchivosRutasInvalidas.
            ActualizarListView(False)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when no node is selected. Otherwise it clears the list and adds the children of
    ''' every node in SelectedNodes, so a multi-selection shows the union of their contents.
    ''' BeginUpdate and EndUpdate bracket the rebuild so the list repaints once.
    ''' </summary>
    Friend Sub ActualizarListView(ByVal bPintarArchivosRutasInvalidas As Boolean)
        Try
            Dim oNodo As TreeNode

            If Not m_frm.treeEstructura.SelectedNode Is Nothing Then
                m_frm.listViewDetalles.BeginUpdate()
                m_frm.listViewDetalles.Items.Clear()
                m_frm.listViewDetalles.SmallImageList = m_frm.ImageListIconos

                For Each oNodo In m_frm.treeEstructura.SelectedNodes
                    MostrarHijosEnListView(oNodo, bPintarArchivosRutasInvalidas)
                Next

                ' The header shows a count unless the selected node is an Expediente, or a
                ' Documento not yet downloaded. For example, a folder with 3 children gets the
                ' "textarchivos" text with ":" removed, followed by " (3)".
                If Not (ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Expediente) And
                Not (ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Documento And
                ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.DocumentoDescargado) = False) Then
                    m_frm.listViewDetalles.Columns(0).Text = ResourcesPool.GetString("textarchivos").ToString().Replace(":", "") & _
                                                            " (" & m_frm.listViewDetalles.Items.Count & ")"
                Else
                    ' For an Expediente the items just added are cleared again and the header gets
                    ' a plain caption. An undownloaded Documento keeps its items and the previous
                    ' header text.
                    If ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Expediente Then
                        m_frm.listViewDetalles.Items.Clear()
                        m_frm.listViewDetalles.Columns(0).Text = ResourcesPool.GetString("TextColumnArchivo")
                    End If

                End If
                m_frm.listViewDetalles.EndUpdate()
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza los ítems de los menús contextuales que se usan para mover
    ''' </summary>
    ''' <remarks>
    ''' Fecha de creación: 05/05/2009
    ''' </remarks>
    Friend Sub treeEstructura_MouseUp()
        Try
            ' Delegates to ActualizarItemsMenuCtxt, so the context menu matches the node selected
            ' by the click.
            ActualizarItemsMenuCtxt()
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza los ítems de los menús contextuales que se usan para mover
    ''' </summary>
    ''' <remarks>
    ''' Fecha de creación: 05/05/2009
    ''' </remarks>
    Friend Sub ActualizarItemsMenuCtxt()
        Try
            If Not m_frm.treeEstructura.SelectedNode Is Nothing Then
                ' The node type converts to the enum's zero value when its attribute is missing.
                Dim oTipoNodo As TipoNodo = CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo), TipoNodo)
                If oTipoNodo = TipoNodo.Expediente Then
                    ' Only an Expediente node gets its menu initialised here.
                    InicializarMenuExpediente(m_frm.treeEstructura.SelectedNode)
                End If
                ' Any node type other than Carpeta and the zero value runs both visado checks.
                If Not (oTipoNodo = Nothing OrElse oTipoNodo = TipoNodo.Carpeta) Then
                    '-- Si es un documento, los archivos...
                    ComprobarComunicacionesVisado()
                    ComprobarVisadoUrgente()
                End If
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Mostrar el label que indica si se pueden o no añadir archivos
    ''' </summary>
    ''' <remarks>
    ''' Fecha de Creación: 23/02/2010
    ''' </remarks>
    Friend Sub ActualizarLabelTituloModoInsercionArchivosTrabajo()
        Try
            If Not m_frm.treeEstructura.SelectedNode Is Nothing Then
                Dim iIdDocumento As Integer
                iIdDocumento = CType(ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), Integer)
                ' The label is set only for a node with a nonzero document id whose EnvioCompleto
                ' is not "1". Otherwise the previous label text stays unchanged. The "&" mnemonic
                ' marker is removed from the resource text, and the document id is appended.
                If (iIdDocumento <> 0) And (ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto) <> "1") Then
                    m_frm.labelModoInsercionArchivos.Text = ResourcesPool.GetString("TextModoAñadirArchivostrabajo").ToString().Replace("&", "") & " " & iIdDocumento.ToString()
                End If
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Muestra en el listView los archivos, carpetas... del nodo dado.
    ''' </summary>
    ''' <remarks>
    ''' Fecha de creación: 09/09/2009
    ''' </remarks>
    Friend Sub MostrarHijosEnListView(ByVal oNodoActual As TreeNode)
        Try
            ' Delegates to the two-argument overload with False, as ActualizarListView() does.
            MostrarHijosEnListView(oNodoActual, False)
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
#End Region

End Class
