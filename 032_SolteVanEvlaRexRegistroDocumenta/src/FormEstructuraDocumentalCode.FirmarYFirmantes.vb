' Signs the files of a document tree with a certificate, shows a summary of the outcome, and opens
' the forms that add professionals, architects and the commissioning party to a document,
' refreshing the data set the caller holds. FirmarEstructura walks a tree node recursively and
' sends each signable file node to FirmarFichero, which writes a Resultado_Firma code into the row
' of dtArchivos for that Id_Archivo whenever the file is refused. ActualizaBarraProgreso lights
' the form's progress bar as files are counted. PresentaResultadosFirma later turns the codes in
' the same table into a message. All of these share the owning form m_frm for the bar, the tree,
' the detail list and the cursor.
Imports Syncfusion.Grid
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Infraestructuras
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Descriptores
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Descriptores
Imports Generic.DataManager
Imports Generic.Log
Imports SolteVan.EvlaRex.Preferencias

Partial Public Class FormEstructuraDocumentalCode
    ''' <summary>
    ''' Step count the progress bar is matched against: only when the bar has exactly this many
    ''' steps does ActualizaBarraProgreso scale file numbers to step indexes.
    ''' </summary>
    Private Const NSTEPS As Integer = 40

    ''' <summary>
    ''' Builds an HTML summary from the Resultado_Firma column of dtArchivos and shows it in a
    ''' dialog. Code 1 counts as signed, and every other value counts as not signed. Under the
    ''' not-signed heading, codes 2 to 8 each get a list item only when some row has that code.
    ''' </summary>
    Private Sub PresentaResultadosFirma(ByVal dtArchivos As DataTable)
        Dim formInfo As Generic.UtilityForms.FormInformacion = Nothing
        Try
            ' The header counts every row, whatever its code. For example, 10 rows with seven 1s,
            ' two 8s and one 3 give a total of 10, signed 7 and not signed 3, followed by list
            ' items for 8 (2) and 3 (1).
            Dim texto As String = "<b>" & Generic.Resources.ResourcesPool.GetString("TextArchivosSeleccionados") & "</b> ("
            texto = texto & dtArchivos.Rows.Count & ")</br></br>"
            'ARCHIVOS FIRMADOS
            If dtArchivos.Select("Resultado_Firma = " & 1).Length <> 0 Then
                texto = texto & "&nbsp;<b>-&nbsp;" & Generic.Resources.ResourcesPool.GetString("TextFirmados") & "</b> ("
                texto = texto & dtArchivos.Select("Resultado_Firma = " & 1).Length & ")</br></br>"
            End If
            'ARCHIVOS NO FIRMADOS
            If dtArchivos.Select("Resultado_Firma <> " & 1).Length > 0 Then
                texto = texto & "&nbsp;<b>-&nbsp;" & Generic.Resources.ResourcesPool.GetString("TextNoFirmados") & "</b> ("
                texto = texto & dtArchivos.Select("Resultado_Firma <> " & 1).Length & ")"

                texto = texto & "<ul>"
                'El archivo no se ha podido firmar debido a que está siendo firmado por el agente
                If dtArchivos.Select("Resultado_Firma = " & 2).Length > 0 Then
                    texto = texto & "<li>" & Generic.Resources.ResourcesPool.GetString("TextFirmadosPorAgente") & " ("
                    texto = texto & dtArchivos.Select("Resultado_Firma = " & 2).Length & ")</li>"
                End If
                'El agente no tiene asociada la función de firma 
                If dtArchivos.Select("Resultado_Firma = " & 3).Length > 0 Then
                    texto = texto & "<li>" & Generic.Resources.ResourcesPool.GetString("TextAgenteNoFuncionRequerida") & " ("
                    texto = texto & dtArchivos.Select("Resultado_Firma = " & 3).Length & ")</li>"
                End If
                'El agente no firma el documento técnico
                If dtArchivos.Select("Resultado_Firma = " & 4).Length > 0 Then
                    texto = texto & "<li>" & Generic.Resources.ResourcesPool.GetString("TextAgenteNoFirmaDocumentoTecnico") & " ("
                    texto = texto & dtArchivos.Select("Resultado_Firma = " & 4).Length & ")</li>"
                End If
                'La carpeta no se firma, solo archivos
                If dtArchivos.Select("Resultado_Firma = " & 5).Length > 0 Then
                    texto = texto & "<li>" & Generic.Resources.ResourcesPool.GetString("TextCarpetaNoFirmable") & " ("
                    texto = texto & dtArchivos.Select("Resultado_Firma = " & 5).Length & ")</li>"
                End If
                'El archivo no está firmado y protegido. Se ha guardado en Servidor pero no se ha firmado
                If dtArchivos.Select("Resultado_Firma = " & 6).Length > 0 Then
                    texto = texto & "<li>" & Generic.Resources.ResourcesPool.GetString("TextArchivosProtegidos") & " ("
                    texto = texto & dtArchivos.Select("Resultado_Firma = " & 6).Length & ")</li>"
                End If
                'El archivo no cumple la integridad
                If dtArchivos.Select("Resultado_Firma = " & 7).Length > 0 Then
                    texto = texto & "<li>" & Generic.Resources.ResourcesPool.GetString("FirmasArchivoNoCumplenIntegridad") & " ("
                    texto = texto & dtArchivos.Select("Resultado_Firma = " & 7).Length & ")</li>"
                End If
                'El archivo está en uso
                If dtArchivos.Select("Resultado_Firma = " & 8).Length > 0 Then
                    texto = texto & "<li>" & Generic.Resources.ResourcesPool.GetString("TextArchivosEnUso") & " ("
                    texto = texto & dtArchivos.Select("Resultado_Firma = " & 8).Length & ")</li>"
                End If
                texto = texto & "</ul>"
            End If

            ' Information-only dialog with no checkbox, no cancel button and no grid, sized to fit
            ' the summary, with the signature icon and the current colours and language applied
            ' before it is shown modally.
            formInfo = New FormInformacion(Generic.Resources.ResourcesPool.GetString("TextResultadoFirma"), texto)
            formInfo.ShowCheck = False
            formInfo.ShowCancel = False
            formInfo.ShowIcon = True
            formInfo.ShowImage = True
            formInfo.IconImage = "imgIconoFirma32"
            formInfo.Height = 350
            formInfo.Width = 440
            formInfo.ShowGrid = False
            formInfo.ChangeColor()
            formInfo.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            formInfo.ShowDialog()
            formInfo.Close()
            ' The main form is repainted after the modal dialog closes so that the area the dialog
            ' covered is redrawn. The Finally block disposes the dialog again on every exit,
            ' including when an exception is thrown.
            m_frm.Refresh()
            formInfo.Dispose()
        Catch exLog As Generic.Log.LogSavedException
            ' The working panel is hidden before the exception is passed on, so a failed summary
            ' does not leave it on screen.
            m_frm.WinPanelWorking.Visible = False
            Throw exLog
        Catch Ex As Exception
            ' Errors that are not already LogSavedException are written to the remote log and
            ' replaced by a LogSavedException. The first Catch passes such an exception up
            ' unchanged, so up the chain each error is recorded once, where it first happens.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            m_frm.WinPanelWorking.Visible = False
            Throw New Generic.Log.LogSavedException()
        Finally
            If ((Not (formInfo) Is Nothing)) Then
                formInfo.Dispose()
                formInfo = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the professionals form for a document and, once it closes, reloads the caller's
    ''' "Profesionales" table from the server so that the caller's DataSet shows any changes made in
    ''' the form.
    ''' </summary>
    Private Sub MostrarAltaProfesionales(ByVal iExpediente As Integer, ByVal iDocumento As Integer, ByRef dSetAgentesDocumento As DataSet)
        Dim objDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim formFicha As SolteVan.EvlaRex.Entidades.FormFichaProfesional = Nothing

        Try
            formFicha = New FormFichaProfesional(iExpediente, iDocumento, m_frm.labelExpediente.Text)
            formFicha.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            formFicha.ChangeColor()
            formFicha.ShowDialog()
            formFicha.Refresh()
            ' The old table must be removed first, or the reloaded one could not be added
            ' alongside it. If "Profesionales" is missing, Remove throws, and the error is logged
            ' and rethrown. A copy is added because a DataTable can belong to only one DataSet.
            dSetAgentesDocumento.Tables.Remove("Profesionales")
            dSetAgentesDocumento.Tables.Add(objDocumento.DameProfesionalesDeDocumento(Nothing, iExpediente, iDocumento).Tables(0).Copy)
            dSetAgentesDocumento.AcceptChanges()
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If ((Not (formFicha) Is Nothing)) Then
                formFicha.Dispose()
                formFicha = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same reload pattern as for professionals, but for the "Colegiados" table of the document.
    ''' Afterwards it keeps only the rows whose id_tipo_colegiado is below 2.
    ''' </summary>
    Private Sub MostrarAltaarquitectos(ByVal iExpediente As Integer, ByVal iDocumento As Integer, ByRef dSetAgentesDocumento As DataSet)
        Dim objDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim formFicha As FormFichaColegiadosDocumento = Nothing

        Try
            formFicha = New FormFichaColegiadosDocumento(iExpediente, iDocumento, m_frm.labelExpediente.Text)
            formFicha.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            formFicha.ChangeColor()
            formFicha.ShowDialog()
            formFicha.Refresh()
            dSetAgentesDocumento.Tables.Remove("Colegiados")
            dSetAgentesDocumento.Tables.Add(objDocumento.DameColegiadosDeDocumento(Nothing, iExpediente, iDocumento, True).Tables(0).Copy)
            Try
                ' For example, rows with types 1, 2 and 3 leave only the type 1 row. Delete only
                ' marks rows, and AcceptChanges then removes them. Any error in this filter is
                ' swallowed, which leaves the reloaded table unfiltered.
                Dim drFilas() As DataRow = dSetAgentesDocumento.Tables("Colegiados").Select("id_tipo_colegiado>=" & 2)
                Dim drFila As DataRow

                For Each drFila In drFilas

                    drFila.Delete()
                Next
                dSetAgentesDocumento.Tables("Colegiados").AcceptChanges()
            Catch exUsu As Exception
            End Try
            dSetAgentesDocumento.AcceptChanges()
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If ((Not (formFicha) Is Nothing)) Then
                formFicha.Dispose()
                formFicha = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the commissioning-party form for a record and document and waits until it is closed.
    ''' Nothing is returned or reloaded here.
    ''' </summary>
    Friend Sub MostrarAltaEncargante(ByVal iIdexpediente As Integer, ByVal iIdDocumentoEncomenda As Integer, ByVal sCodExpediente As String)
        Dim formFichaEncargante As FormFichaEncargante = Nothing

        Try
            ' The wait cursor is set before the form is built, and the Finally block restores the
            ' default cursor even if building or showing the form fails.
            m_frm.Cursor = Cursors.WaitCursor
            m_frm.Refresh()
            formFichaEncargante = New FormFichaEncargante(iIdexpediente, iIdDocumentoEncomenda, sCodExpediente)
            formFichaEncargante.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            formFichaEncargante.ChangeColor()
            formFichaEncargante.ShowDialog()
            m_frm.Cursor = Cursors.Default
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If ((Not (formFichaEncargante) Is Nothing)) Then
                formFichaEncargante.Dispose()
                formFichaEncargante = Nothing
            End If
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Lights progress bar steps 0 through iPasoActual, inclusive. iNSteps is the number of bar
    ''' steps one file should cover, and it is turned into a per-file fraction of the bar.
    ''' </summary>
    Private Function ActualizaBarraProgreso(ByVal iNSteps As Integer, ByVal iPasoActual As Integer, Optional ByVal refrescarListViewDetalles As Boolean = True)
        Dim i As Integer
        Try
            ' A bar that was never set up has zero steps, which would make the division below
            ' meaningless, so it is initialised first.
            If m_frm.ProgressBarWorking.TotalNumberOfSteps = 0 Then InicializaLaBarra(1, "", True)

            ' Example: a bar of 40 steps with iNSteps 16 gives portstep 0.4. For iPasoActual 3, i
            ' = 3 maps to Floor(3 / 0.4) = 7, so steps up to index 7 are lit.
            Dim portstep As Double = CDbl(iNSteps / m_frm.ProgressBarWorking.TotalNumberOfSteps)
            Dim paso As Integer
            ' If iNSteps is 0, the bar collapses to a single step and portstep becomes 1, so the
            ' loop uses the plain index branch.
            If portstep = 0 Then
                portstep = 1
                m_frm.ProgressBarWorking.TotalNumberOfSteps = 1
            End If

            ' Every call lights all steps from 0 again instead of only the new ones. Only a bar of
            ' exactly NSTEPS steps is scaled; any other size lights step i directly.
            For i = 0 To iPasoActual
                If m_frm.ProgressBarWorking.TotalNumberOfSteps = NSTEPS Then
                    paso = CInt(System.Math.Floor(i / (portstep)))
                    m_frm.ProgressBarWorking.LitStep(paso) = True
                Else
                    m_frm.ProgressBarWorking.LitStep(i) = True
                End If
            Next
            m_frm.WinPanelWorking.Refresh()
            If refrescarListViewDetalles Then m_frm.listViewDetalles.Refresh()
            ' Signing runs on the UI thread, so pending messages are processed here to let the bar
            ' and the list repaint during long runs.
            Windows.Forms.Application.DoEvents()
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Recursively signs every file under a node. iContador is passed ByRef, so one counter is
    ''' shared by the whole walk and across recursive calls. It rises only for files whose signing
    ''' call returned without an error.
    ''' </summary>
    Friend Sub FirmarEstructura(ByVal oNodoSeleccionado As TreeNode, ByVal oCert As System.Security.Cryptography.X509Certificates.X509Certificate2, ByVal iIdEntidad As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal dtArchivos As DataTable, Optional ByRef iContador As Integer = 0, Optional ByVal dStep As Double = 0)
        Dim j As Integer
        Dim oHijo As TreeNode
        Dim arFirmantesYaComprobadas As New ArrayList

        Try
            ' Node type comes from the node's own attributes. Any node that is not a signable file
            ' is treated as a container, and only its children are visited.
            j = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo)
            ' Files are signed; a file imported from another version falls to the folder
            ' branch and is only walked for children, so it is never signed here.
            If j = TipoNodo.Fichero AndAlso Not ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
                'FICHERO
                Try
                    ' A failure in one file is swallowed so the rest of the tree is still
                    ' processed. FirmarFichero has already logged such a failure, and for that
                    ' file the bar, the counter and the completed-signature attribute are left
                    ' unchanged.
                    FirmarFichero(oNodoSeleccionado, oCert, iIdEntidad, iIdEntidadCertificadora, dtArchivos)
                    ' dStep times the bar size becomes the iNSteps of ActualizaBarraProgreso, and
                    ' the counter before it is incremented is the step to light up to.
                    ActualizaBarraProgreso(dStep * m_frm.ProgressBarWorking.TotalNumberOfSteps, iContador)
                    ' The completed-signature attribute is recalculated from the node even when
                    ' FirmarFichero returned early, for example for a file in use. The tree
                    ' therefore shows the file's current state.
                    AsignarAtributoANodo(oNodoSeleccionado, TipoAtributos.FirmaRequeridaCompletada.ToString, TipoAtributos.FirmaRequeridaCompletada, False, GetType(Boolean), ComprobarFirmaRequeridaCompletaArchivo(oNodoSeleccionado))
                    iContador += 1
                Catch ex As Exception
                End Try

            Else
                'CARPETA
                'Recorremos los hijos del nodo que se está generando el XML
                oHijo = oNodoSeleccionado.FirstNode
                ' Children are visited in tree order through FirstNode and NextNode, each with the
                ' same certificate, table and shared counter.
                While Not oHijo Is Nothing
                    FirmarEstructura(oHijo, oCert, iIdEntidad, iIdEntidadCertificadora, dtArchivos, iContador, dStep)
                    oHijo = oHijo.NextNode
                End While
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Signs one file node with oCert if it is digital, exists, is free and is not yet signed by
    ''' the entity. The refusal codes named in the branches below are written to the dtArchivos row
    ''' for that Id_Archivo, so that row must exist. On success it updates the node's signature
    ''' data, the tree and the detail list, and it writes no Resultado_Firma value.
    ''' </summary>
    Private Sub FirmarFichero(ByVal oNodoFichero As TreeNode, ByVal oCert As System.Security.Cryptography.X509Certificates.X509Certificate2, ByVal iIdEntidad As Integer, _
                              ByVal iIdEntidadCertificadora As Integer, ByVal dtArchivos As DataTable)
        Dim sRutaArchivo As String
        Dim sPass As String = ""
        Dim bFirmado As Boolean
        Dim pCertificadoTORTAFEN As CertificadoTORTAFEN
        Dim numColegiado As Integer
        Dim sPassNTotal As String = ""
        Dim dtFirmasArchivo As DataTable
        Dim bFirmadoNBBDD As Boolean
        Dim oCertEntidad As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing
        Dim iIdArchivo As Integer
        Dim bAFirmar As Boolean
        Dim dFechaFirma As Date = Nothing

        Try
            sRutaArchivo = sDameRutaFichero(oNodoFichero)
            ' Nodes whose format is not Digital are left untouched and get no code at all.
            If ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.Formato) = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TratamientoFormatoDocumento.Digital Then
                ' 1.- Existe el archivo?
                If IO.File.Exists(sRutaArchivo) Then
                    ' 2.- El archivo está en uso?
                    iIdArchivo = ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.ArchivoIdArchivo)
                    ' A file another process holds is recorded as in use and skipped before any
                    ' signature data is read.
                    If ArchivoEnUso(sRutaArchivo) Then
                        dtArchivos.Select("Id_Archivo = " & iIdArchivo)(0).Item("Resultado_Firma") = SolteVan.ComponentesDeServidor.Constantes.TiposResultadosFirma.ArchivoEnUso
                        Exit Sub
                    End If
                    ' 3.- Obtener los datos de las firmas del archivo y las claves de la entidad.
                    dtFirmasArchivo = ObtenerValorAtributoEnNodo(oNodoFichero, TipoAtributos.DatosFirmasArchivo)
                    pCertificadoTORTAFEN = New CertificadoTORTAFEN
                    ' The two key strings start empty and are handed to GetClavesEntidad and then
                    ' to the file signature check.
                    pCertificadoTORTAFEN.GetClavesEntidad(iIdEntidad, sPass, sPassNTotal)
                    ' 4.- Comprobar si el archivo está ya firmado por la entidad
                    bFirmadoNBBDD = pCertificadoTORTAFEN.bArchivoFirmadoPorEntidadEnBBDD(iIdEntidad, dtFirmasArchivo)
                    ' The database record is checked first. A file already recorded as signed by
                    ' this entity is skipped with no further checks and no code written.
                    If Not bFirmadoNBBDD Then ' Si está firmado es que ya se ha firmado una vez satisfactoriamente y no tocarlo mas.
                        ' The read-only flag is cleared first so that the file can be read for its
                        ' signature and written when signed.
                        IOUtils.ChangeFileAttribute(sRutaArchivo, IO.FileAttributes.ReadOnly, False)
                        bFirmado = pCertificadoTORTAFEN.bArchivoFirmadoPorEntidad(sRutaArchivo, sPass, sPassNTotal, oCertEntidad, dFechaFirma)
                        If Not bFirmado Then
                            ' 5.- Comprobar si hay que firmar, comparando el valor_firmar con el número de firmas obligatorio
                            bAFirmar = True
                            ' A row for this file with Valor_Firmar = 0 means no signature is
                            ' needed. The file is then left alone with no code written, and the
                            ' same happens when no certificate was given.
                            If dtArchivos IsNot Nothing AndAlso dtArchivos.Rows.Count > 0 Then
                                If dtArchivos.Select("Id_Archivo = " & iIdArchivo & " AND Valor_Firmar = 0").Length > 0 Then bAFirmar = False
                            End If

                            ' Existing signatures must pass the integrity check before a new one
                            ' is added. A failed check is recorded as code
                            ' FirmasArchivoNoCumplenIntegridad.
                            If bAFirmar AndAlso Not oCert Is Nothing Then
                                ' 6.- Comprobar que las firmas son íntegras
                                If pCertificadoTORTAFEN.VerificarIntegridadFirmas(sRutaArchivo) Then
                                    'Firmar
                                    If pCertificadoTORTAFEN.FirmarArchivo(sRutaArchivo, oCert, iIdEntidadCertificadora, dFechaFirma) Then
                                        'Añadimos a los datos de las firmas la nueva firma
                                        pCertificadoTORTAFEN.AnadirInfoFirma(dtFirmasArchivo, oCert, dFechaFirma, sPassNTotal)
                                        'Se añade al árbol informacíon de la firma del archivo en el Nodo
                                        AnadirInformacionDeFirmaANodoArchivoDesdeFirma(oNodoFichero, dtFirmasArchivo)
                                        'Se actualiza visualmente el árbol de objetos
                                        MostrarFirmasDeNodofichero(oNodoFichero)
                                        'Se actualiza el aspecto del nodo en el TreeView
                                        PonIconoSegunNodo(oNodoFichero)
                                        'Se actualiza el listview de detalle con la información sobre las firmas.
                                        ActualizarListView()
                                        ' The detail list and the tree are repainted at once so
                                        ' each signed file shows up during the walk rather than
                                        ' only at the end.
                                        m_frm.listViewDetalles.Refresh()
                                        m_frm.treeEstructura.Refresh()
                                    Else
                                        ' The signing call reported failure, and the file is
                                        ' recorded as protected.
                                        dtArchivos.Select("Id_Archivo = " & iIdArchivo)(0).Item("Resultado_Firma") = SolteVan.ComponentesDeServidor.Constantes.TiposResultadosFirma.ArchivoProtegido
                                    End If
                                Else
                                    ' The file's existing signatures did not pass the integrity
                                    ' check.
                                    dtArchivos.Select("Id_Archivo = " & iIdArchivo)(0).Item("Resultado_Firma") = SolteVan.ComponentesDeServidor.Constantes.TiposResultadosFirma.FirmasArchivoNoCumplenIntegridad
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A missing file is flagged as an invalid path, drawn in red and reported in
                    ' its own message box. The method then returns normally, so the walk goes on
                    ' to the next file.
                    AsignarAtributoANodo(oNodoFichero, "RutaInvalida", TipoAtributos.ArchivoRutaInvalida, False, GetType(Boolean), True)
                    oNodoFichero.ForeColor = Color.Red
                    ActualizarListView(True)
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextArchivoInexistente") & vbCrLf & oNodoFichero.Text)
                    m_frm.Refresh()
                End If
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the record and document ids stored on the node and defers to the overload with no
    ''' data set, which makes it load the architects from the server.
    ''' </summary>
    Private Function GetColegiadosFirmantes(ByVal oNodo As TreeNode) As ArrayList
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer

        Try
            iIdExpediente = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdExpediente)
            iIdDocumento = ObtenerValorAtributoEnNodo(oNodo, TipoAtributos.IdDocumento)

            Return GetColegiadosFirmantes(iIdExpediente, iIdDocumento, Nothing)
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct Id_Entidad values of rows in the first table whose firma is 1. Example:
    ''' rows (5, 1), (5, 1), (7, 0) and (9, null) give [5]. A data set passed in is used as it is,
    ''' and a null one is loaded for the document. An empty table gives an empty list.
    ''' </summary>
    Private Function GetColegiadosFirmantes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetColegiados As DataSet) As ArrayList
        Dim objDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim dr As DataRow
        Dim arColegiadosFirmantes As ArrayList

        Try
            If dSetColegiados Is Nothing Then
                objDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
                dSetColegiados = objDocumento.DameColegiadosDeDocumento(iIdExpediente, iIdDocumento)
            End If
            arColegiadosFirmantes = New ArrayList
            If Not dSetColegiados Is Nothing AndAlso dSetColegiados.Tables.Count > 0 AndAlso dSetColegiados.Tables(0).Rows.Count > 0 Then
                ' Obtenemos el número de colegiados firmantes
                For Each dr In dSetColegiados.Tables(0).Rows
                    ' The DBNull test comes first so that the comparison with 1 is never made on a
                    ' null field.
                    If Not dr.Item("firma") Is System.DBNull.Value AndAlso dr.Item("firma") = 1 Then
                        ' Contains compares boxed values with Equals, so equal ids of the same
                        ' numeric type are counted only once.
                        If Not arColegiadosFirmantes.Contains(dr.Item("Id_Entidad")) Then
                            arColegiadosFirmantes.Add(dr.Item("Id_Entidad"))
                        End If
                    End If
                Next
            End If
            Return arColegiadosFirmantes
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same selection as for architects, but it reads the "profesionales" table and keys signers by
    ''' nif instead of entity id. Example: three rows with firma 1 and nifs A, A and B give [A, B].
    ''' </summary>
    Private Function GetArqTecnicosFirmantes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetAgentes As DataSet) As ArrayList
        Dim objDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim dr As DataRow
        Dim arProfesionalesFirmantes As ArrayList

        Try
            If dSetAgentes Is Nothing Then
                objDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
                dSetAgentes = objDocumento.DameProfesionalesDeDocumento(iIdExpediente, iIdDocumento)
            End If
            arProfesionalesFirmantes = New ArrayList
            ' When the set has any table, one named "profesionales" must be among them. The name
            ' lookup matches "Profesionales" as well, because DataSet table names are found
            ' regardless of case when only one table matches.
            If Not dSetAgentes Is Nothing AndAlso dSetAgentes.Tables.Count > 0 AndAlso dSetAgentes.Tables("profesionales").Rows.Count > 0 Then
                ' Obtenemos el número de arquitecto técnicos firmantes
                For Each dr In dSetAgentes.Tables("profesionales").Rows
                    If Not dr.Item("firma") Is System.DBNull.Value AndAlso dr.Item("firma") = 1 Then
                        If Not arProfesionalesFirmantes.Contains(dr.Item("nif")) Then
                            arProfesionalesFirmantes.Add(dr.Item("nif"))
                        End If
                    End If
                Next
            End If
            Return arProfesionalesFirmantes
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

End Class
