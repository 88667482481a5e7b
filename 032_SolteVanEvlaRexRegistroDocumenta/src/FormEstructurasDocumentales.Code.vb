' Decides whether a document node in the structure tree meets the signing conditions needed to
' proceed, and tells the user what fails. ComprobarCondicionesFirmaDocumento loads the document's
' signature data set and either takes the simplified path, or checks that the required folders are
' signed and then calls ComprobarCondicionesFirmaFunciones. That function walks each selected
' folder and its delivered files. It matches every signing function against the agents in the
' Colegiados, Profesionales and Encargantes tables and against the file's signature rows, and
' returns a table of failing files. ComprobarSiHayExcepcionParaLaFuncion lets it skip functions a
' Visado procedure does not need for the folder.
Imports System.Collections
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources
Imports System.Data

Imports System.Security
Imports System.Security.Cryptography
Imports Generic.Security.SHA
Imports System.Security.Cryptography.X509Certificates
Imports Generic.Services
Imports Generic.UtilityForms

Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Documentos

Imports System.Text

Imports Syncfusion.Windows.Forms.Tools
Imports Syncfusion.Windows.Forms


Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Estructuras
Imports SolteVan.ComponentesDeServidor.Utilidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Utilidades

Partial Public Class FormEstructuraDocumentalCode

#Region "Eventos del menu"
#Region "Archivos Adjuntos"

#End Region

#Region "Certificados"

    '''<summary>Compruebalas condiciones de firma en un documento</summary>
    Private Function ComprobarCondicionesFirmaDocumento(ByVal oNodoSeleccionado As TreeNode, ByVal bMostrarMensajes As Boolean) As Boolean
        ' Returns True only when the selected document may be sent. The flag starts True for
        ' older-model documents and False for new-model ones, and each failed check clears it.
        ' With bMostrarMensajes False the same checks run without any message. oCarpetas starts as
        ' Nothing because the folder check is what fills it.
        Dim Estructuras As SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim doc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Dim dSet As New DataSet

        Dim oFilasFuciones As ArrayList
        Dim oFilasFucionesExcepcionExcepcion As ArrayList

        Dim oCarpetas As ArrayList = Nothing
        Dim oIdsEstructurasNoFirmadas As ArrayList
        Dim oIdsEstructurasPadre As ArrayList

        Try
            Estructuras = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

            Dim sCadena As String
            Dim sNombreCarpeta As String

            Dim iIddoc As Integer

            Dim bDocumentoModificable As Boolean

            'COMPROBAMOS SI SE CUMPLEN LAS CONDICIONES DE FIRMA SIMPLIFICADAS
            iIddoc = CInt(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdDocumento))
            ' The signature data set is keyed by the expediente held on the owning form and the
            ' document id stored on the node. Its Firmas, Colegiados, Profesionales and
            ' Encargantes tables feed every later check.
            dSet = Estructuras.GetInfoFirmaDocumento(m_frm.m_iIdExpediente, iIddoc)

            doc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()
            doc.DameAgentesDocumento(Nothing, dSet, m_frm.m_iIdExpediente, iIddoc)


            Dim bNuevoModelo As Boolean = CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DocumentoNuevoModelo), Boolean)

            ' Older-model documents start as modifiable; new-model ones start False and can only
            ' become modifiable in the full check below.
            If Not bNuevoModelo Then
                bDocumentoModificable = True
            End If

            ' A missing or table-less data set skips every check, and the method returns False.
            If Not dSet Is Nothing AndAlso dSet.Tables.Count > 0 Then
                'Esta condicion esta hecha para que se siga mostrando el aspa.
                If bDocumentoModificable AndAlso (dSet.Tables("Firmas").Select("Id_Tipo_Estructura=" & 1).GetLength(0) > 0 AndAlso (dSet.Tables("Firmas").Select("Id_Tipo_Estructura=" & 1)(0)("Id_Grupo_Documental") Is DBNull.Value OrElse dSet.Tables("Firmas").Select("Id_Tipo_Estructura=" & 1)(0)("firma") Is DBNull.Value)) OrElse dSet.Tables("Firmas").Select("Id_Tipo_Estructura=" & 2).GetLength(0) > 0 AndAlso (dSet.Tables("Firmas").Select("Id_Tipo_Estructura=" & 2)(0)("Id_Grupo_Documental") Is DBNull.Value OrElse dSet.Tables("Firmas").Select("Id_Tipo_Estructura=" & 2)(0)("firma") Is DBNull.Value) Then
                    ' When bCompruebaFirmasDigitales fails, the full-submission menu item is left
                    ' enabled but unchecked and not checkable, and the document is refused.
                    If Not bCompruebaFirmasDigitales(oNodoSeleccionado) Then

                        m_frm.m_MenuEnvioCompleto.Checkable = False
                        m_frm.m_MenuEnvioCompleto.Checked = False
                        m_frm.m_MenuEnvioCompleto.Enabled = True

                        If bMostrarMensajes Then
                            ' The message depends on the title type. Types accepted by
                            ' CompruebaEsDocumentoTipoCertificadoFinalObra get a plain text; the
                            ' others get the resource text saying all files must be signed.
                            If Not SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento)) Then
                                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXTO_DOC_DEBE_TENER_TODOS_LOS_FICHEROS_FIRMADOS))


                            Else
                                WinMsgForm.ShowMsg("Non se cumplen condicions de firma")

                            End If
                        End If
                        m_frm.Refresh()
                        bDocumentoModificable = False
                    Else

                        'En este punto debemos comprobar que todos los archivos elemento firmados del documento lo estan
                        If Not CompruebaArchivosElementosFirmadosDocumento(oNodoSeleccionado) Then
                            If bMostrarMensajes Then
                                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXTO_DOC_DEBE_TENER_TODOS_LOS_FICHEROS_ELEMENTOS_FIRMADOS))
                            End If
                            bDocumentoModificable = False

                        End If

                    End If
                Else
                    oIdsEstructurasNoFirmadas = New ArrayList
                    oIdsEstructurasPadre = New ArrayList
                    Dim bDocumentoSolicitado As Boolean = False
                    ' Collects the node's structure ids into the two lists. The parent ids are
                    ' what later limit which folders ComprobarCarpetasFirmaNecesaria and
                    ' ComprobarCondicionesFirmaFunciones look at.
                    GetIdsEstructurasNodo(oNodoSeleccionado, oIdsEstructurasPadre, oIdsEstructurasNoFirmadas, bDocumentoSolicitado)


                    Dim oResultados As DataTable = Nothing
                    ' In this branch only new-model documents go on to the folder and function
                    ' checks; older-model ones end here as not modifiable.
                    bDocumentoModificable = bNuevoModelo
                    'si hay que enviar el documento completo, comprobamos si todas las carpetas y archivos que permiten subsanacion estan firmados
                    If bDocumentoModificable AndAlso Not ComprobarCarpetasFirmaNecesaria(dSet, oIdsEstructurasPadre, oCarpetas, CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada), Boolean), CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.AgentesDocumento), System.Data.DataSet), CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdVisadoTramite), tiposTramite)) Then

                        If bMostrarMensajes Then

                            ' Singular or plural heading text is picked from the folder count; for
                            ' example, a single folder gives TextTextoArchivosCarpeta.
                            If oCarpetas.Count = 1 Then
                                sCadena = ResourcesPool.GetString("TextTextoArchivosCarpeta")
                            Else
                                sCadena = ResourcesPool.GetString("TextTextoArchivosCarpetas")
                            End If
                            ' The message is built with "<br></br>" line breaks, one folder name
                            ' per line, each prefixed by " - ".
                            sCadena &= "<br></br>"
                            For Each sNombreCarpeta In oCarpetas
                                If sNombreCarpeta = oCarpetas(0) Then
                                    sCadena &= " - " & sNombreCarpeta
                                ElseIf sNombreCarpeta = oCarpetas(oCarpetas.Count - 1) Then
                                    sCadena &= " - " & sNombreCarpeta
                                Else
                                    sCadena &= " - " & sNombreCarpeta
                                End If
                                sCadena &= "<br></br>"
                            Next


                            If bMostrarMensajes AndAlso Not sCadena = "" Then
                                ' FormInformacion shows the folder list modally, with no cancel
                                ' button or check box and with the signature icon. It is closed,
                                ' the main form refreshed, then disposed, and the document is
                                ' marked not modifiable.
                                Dim frmMsg As New FormInformacion(ResourcesPool.GetString("TextResultadoComprobacionFirmas"), sCadena)
                                frmMsg.ShowCheck = False
                                frmMsg.ShowCancel = False
                                frmMsg.ShowIcon = True
                                frmMsg.IconImage = "imgIconoFirma32"

                                frmMsg.Height = 400
                                frmMsg.Width = 600

                                frmMsg.ChangeColor()
                                frmMsg.ChangeLanguage(ResourcesPool.Manager)
                                frmMsg.ShowDialog()
                                frmMsg.Close()
                                m_frm.Refresh()
                                frmMsg.Dispose()

                                bDocumentoModificable = False
                            End If

                        End If


                    End If

                    If bDocumentoModificable Then
                        Dim dtFechaEntradaFunciones As DateTime
                        ' A negative workflow object id takes the current moment as the entry
                        ' date; otherwise the node's entry date is used. Certificates must still
                        ' be valid after this moment to count.
                        If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdObjetoUnicoWorkflow) < 0 Then
                            dtFechaEntradaFunciones = Now
                        Else
                            dtFechaEntradaFunciones = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.FechaEntrada)
                        End If

                        ' Since the flag is True at this point, comparing it with the function
                        ' result leaves it equal to that result. oResultados receives the table of
                        ' failing files.
                        bDocumentoModificable = bDocumentoModificable = ComprobarCondicionesFirmaFunciones(dSet, oIdsEstructurasPadre, oResultados, CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DocumentoDeModicacionesDeDocumentacionPreviaVisada), Boolean), CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdVisadoTramite), tiposTramite), dtFechaEntradaFunciones)

                        'Comprobamos las funciones
                        If Not bDocumentoModificable AndAlso Not oResultados Is Nothing AndAlso oResultados.Rows.Count > 0 AndAlso oResultados.Select("Resultado = 0").Length > 0 Then
                            Dim frmMsg As New FormInformacion(ResourcesPool.GetString("TextResultadoComprobacionFirmas"), "")
                            frmMsg.ShowCheck = False
                            frmMsg.ShowCancel = False


                            frmMsg.ShowIcon = True
                            frmMsg.IconImage = "imgIconoFirma32"


                            frmMsg.Height = 400
                            frmMsg.Width = 800

                            frmMsg.ShowGrid = True
                            frmMsg.GridInfo = oResultados
                            Dim Images As New ArrayList
                            ' The incorrect icon is added before the correct one. FormInformacion
                            ' draws them in the column named by the TextCVEResultado resource.
                            Images.Add("imgIncorrecto")
                            Images.Add("imgCorrecto")
                            frmMsg.GridRecursosImagenes = Images
                            frmMsg.GridColumnaValoresImagen = ResourcesPool.GetString("TextCVEResultado")

                            Dim columnasNoVisibles As New ArrayList()
                            ' Hiding these three columns leaves only the file path and the
                            ' observations visible in the grid.
                            columnasNoVisibles.Add("Resultado")
                            columnasNoVisibles.Add("Id_Archivo")
                            columnasNoVisibles.Add("Carpeta")


                            frmMsg.GridColumnasNoVisibles = columnasNoVisibles


                            frmMsg.ChangeColor()
                            frmMsg.ChangeLanguage(ResourcesPool.Manager)
                            frmMsg.ShowDialog()
                            frmMsg.Close()
                            m_frm.Refresh()
                            frmMsg.Dispose()
                        End If
                    End If

                End If

            Else
                bDocumentoModificable = False
            End If

            If bDocumentoModificable Then
                ' A last check on the document's files can still refuse it. The document stays
                ' modifiable only if that check returns False.
                bDocumentoModificable = Not bComprobarMostrarSinRequisitosFirmaCompletadosEnArchivosDeDocumento(oNodoSeleccionado)
            End If

            Return bDocumentoModificable

        Catch excLog As LogSavedException
            ' An already logged exception is passed on unchanged so it is not logged twice. Any
            ' other exception is logged remotely and replaced by LogSavedException.
            Throw excLog
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            ' The Finally block only drops the local references, whether the method returned or
            ' threw.
            Estructuras = Nothing
            doc = Nothing

            oCarpetas = Nothing
            oFilasFuciones = Nothing
            oFilasFucionesExcepcionExcepcion = Nothing
            oIdsEstructurasNoFirmadas = Nothing
            oIdsEstructurasPadre = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns False when any delivered file in the given folders misses a required signature, and
    ''' fills dtResult with one row per failing file. dtResult is always created anew; with no
    ''' failures it stays empty and the result is True. Each file is checked against the folder's
    ''' signing functions, each function against the agents that hold it, and each agent against the
    ''' file's signature rows whose certificate was still valid at dtFechaEntrada.
    ''' </summary>
    Private Function ComprobarCondicionesFirmaFunciones(ByVal dSet As DataSet, ByVal oIdsCarpetas As ArrayList, ByRef dtResult As DataTable, ByVal bDocModificado As Boolean, ByVal iIdVisadotramite As SolteVan.ComponentesDeServidor.Constantes.tiposTramite, ByVal dtFechaEntrada As DateTime) As Boolean

        Try
            Dim bResult As Boolean
            Dim oDtFunciones As DataTable
            Dim fila As DataRow
            Dim filaResult As DataRow
            Dim filaWorkflow As DataRow
            Dim filaFirma As DataRow
            Dim filaAgente As DataRow
            Dim aFilasFirmas() As DataRow
            Dim filas() As DataRow
            Dim oIdsArchivosComprobados As New ArrayList

            Dim oIdsCarpetasComprobados As New ArrayList
            Dim sIds_Funcionarios As String

            Dim iId_Archivo As Integer
            Dim iId_Estructura As Integer

            Dim iId_Funcion As Integer
            Dim bResultFuncion As Boolean
            Dim bBuscarCertificadoReconocido As Boolean

            ' Columns are added without a type. Only failing files are ever added, always with
            ' Resultado 0.
            dtResult = New DataTable("ResultadosComprobacionFirma")
            dtResult.Columns.Add("Resultado")
            dtResult.Columns.Add("Id_Archivo")
            dtResult.Columns.Add("Carpeta")
            dtResult.Columns.Add(TAG_ARCHIVO)
            dtResult.Columns.Add("Observaciones")

            Dim sCadena As String
            Dim iId_Colegio As Integer

            Dim bFirmadoArchivo As Boolean
            Dim sCadenaFuncionesDocumento As String
            Dim sObservaciones As String

            Dim bExisteCondicionFuncionResultado As Boolean
            Dim bFaltaFirmaObligatoria As Boolean

            bResult = True

            Dim filasFirmas() As DataRow

            ' Folder rows are structure types 1 and 2. Firmas can hold several rows per folder, so
            ' folders and files are de-duplicated through the two "Comprobados" lists.
            sCadena = "(Id_Tipo_Estructura= " & 2 & " Or Id_Tipo_Estructura= " & 1 & ") "
            filasFirmas = dSet.Tables("Firmas").Select(sCadena)
            For Each filaWorkflow In filasFirmas
                iId_Estructura = filaWorkflow("Id_Estructura")

                ' Folders outside oIdsCarpetas are ignored, so an empty list checks nothing and
                ' returns True.
                If oIdsCarpetas.Contains(iId_Estructura) Then

                    If Not oIdsCarpetasComprobados.Contains(iId_Estructura) Then
                        oIdsCarpetasComprobados.Add(iId_Estructura)

                        ' The folder's function table, once exceptions for the procedure type are
                        ' applied, serves two uses: the Visado exception check and the lookup of
                        ' function codes for the observations.
                        oDtFunciones = GetFuncionesCarpeta(filaWorkflow("Id_Grupo_Documental"), filaWorkflow("Id_Documentacion"), bDocModificado)

                        GetFuncionesCarpetaExcepciones(oDtFunciones, dSet.Tables("colegiados"), iIdVisadotramite)

                        ' A folder's files are the Entrega rows whose parent structure is that
                        ' folder.
                        sCadena = "Id_Estructura_Padre = " & filaWorkflow("Id_Estructura") & " And Id_Tipo_Estructura= " & TiposEstructuras.Entrega
                        filas = dSet.Tables("Firmas").Select(sCadena)

                        For Each fila In filas
                            'Bucle para cada archivo
                            sObservaciones = ""
                            bFaltaFirmaObligatoria = False
                            iId_Archivo = fila("Id_Archivo")
                            If Not oIdsArchivosComprobados.Contains(iId_Archivo) Then
                                oIdsArchivosComprobados.Add(iId_Archivo)

                                bFirmadoArchivo = True
                                ' Only folders whose Permitir_Archivos_No_Firmados is 0 check
                                ' their files. A null or any other value accepts every file as
                                ' signed.
                                If filaWorkflow("Permitir_Archivos_No_Firmados") IsNot DBNull.Value AndAlso filaWorkflow("Permitir_Archivos_No_Firmados") = 0 Then
                                    ' A file row without id_Entidad has no signature at all. It
                                    ' fails straight away with the not-signed message.
                                    If fila("id_Entidad") Is DBNull.Value Then
                                        bFirmadoArchivo = False
                                    Else
                                        'buscaremos si la firma necesita de un certificado reconocido, en el caso de firma desde colegiado y funcionarios
                                        bBuscarCertificadoReconocido = False
                                        sCadena = "Id_Grupo_Documental = " & filaWorkflow("Id_Grupo_Documental") & " And Id_Documentacion = " & filaWorkflow("Id_Documentacion")
                                        ' The documentary group and documentation must have a row
                                        ' in TIPOS_Grupos_documentales_documentacion, because the
                                        ' first match is read without a count check. A value of 1
                                        ' in Necesita_Cumplir_Politica_Firma requires a recognised
                                        ' certificate.
                                        If Not m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion").Select(sCadena)(0)("Necesita_Cumplir_Politica_Firma") Is DBNull.Value Then
                                            If m_frm.m_dSetTipos.Tables("TIPOS_Grupos_documentales_documentacion").Select(sCadena)(0)("necesita_Cumplir_Politica_Firma") = 1 Then
                                                bBuscarCertificadoReconocido = True
                                            End If
                                        End If


                                        ' Function rows with Firma of at least Puede are taken.
                                        ' When bDocModificado is False, only the rows with
                                        ' aplicacion_modificados 0 are kept.
                                        If bDocModificado Then
                                            sCadena = "Id_Grupo_Documental = " & filaWorkflow("Id_Grupo_Documental") & " And Id_Documentacion = " & filaWorkflow("Id_Documentacion") & " And Firma >= " & TiposRequerimientosFirmaAchivosFuncion.Puede
                                        Else
                                            sCadena = "Id_Grupo_Documental = " & filaWorkflow("Id_Grupo_Documental") & " And Id_Documentacion = " & filaWorkflow("Id_Documentacion") & " And Firma >= " & TiposRequerimientosFirmaAchivosFuncion.Puede & " And aplicacion_modificados=0"

                                        End If

                                        ' Mandatory functions come first, so a satisfied optional
                                        ' function cannot end the loop before they are checked.
                                        aFilasFirmas = dSet.Tables("Firmas").Select(sCadena, "Firma DESC")

                                        For Each filaFirma In aFilasFirmas
                                            'buscamos si hay excepcion, de ser asi nos saltamos la funcion
                                            If ComprobarSiHayExcepcionParaLaFuncion(oDtFunciones, iIdVisadotramite, filaFirma("id_funcion")) Then
                                                Continue For
                                            End If

                                            iId_Funcion = filaFirma("Id_Funcion")
                                            bResultFuncion = True

                                            'reseteamos la condicion de firma dela funcion
                                            bExisteCondicionFuncionResultado = False

                                            ' The date is written in a sortable text format so the
                                            ' filter can compare it with
                                            ' Fecha_fin_Validez_Certificado. A signature whose
                                            ' certificate ended before the entry moment does not
                                            ' count.
                                            sCadena = "Id_Archivo = " & iId_Archivo & " And Fecha_fin_Validez_Certificado>'" & dtFechaEntrada.ToString("yyyy-MM-dd HH:mm:ss.fff") & "'"
                                            If bBuscarCertificadoReconocido Then
                                                ' When a recognised certificate is needed,
                                                ' signatures whose certifying entity id is 1 are
                                                ' excluded as well.
                                                sCadena &= " And Id_Entidad_Certificadora <> " & 1
                                            End If

                                            'BUSCAMOS ENTRE LOS QUE FIRMAN EL DOCUMENTO DESDE COLEGIACION
                                            For Each filaAgente In dSet.Tables("Colegiados").Rows
                                                If Not filaAgente("firma") Is DBNull.Value AndAlso filaAgente("firma") = 1 Then
                                                    iId_Colegio = filaAgente("Id_Entidad")
                                                    sCadenaFuncionesDocumento = filaAgente("Ids_Funciones")
                                                    sIds_Funcionarios = filaAgente("nif")

                                                    ' Splitting on commas matches whole ids only. With
                                                    ' Ids_Funciones "3,12", function 2 gives the parts
                                                    ' "3" and "12" and no match, while function 12
                                                    ' matches.
                                                    If System.Array.IndexOf(sCadenaFuncionesDocumento.Split(","c), CStr(iId_Funcion)) <> -1 Then
                                                        bExisteCondicionFuncionResultado = True
                                                        If dSet.Tables("Firmas").Select(sCadena & " And nif_en_archivo = '" & sIds_Funcionarios & "'").Length = 0 Then
                                                            bResultFuncion = False
                                                            If filaFirma("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                                                                ' Exit For leaves only this agent loop; the
                                                                ' professional and applicant loops below still run
                                                                ' for the same function.
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next


                                            'BUSCAMOS ENTRE LOS QUE FIRMAN EL DOCUMENTO DESDE funcionarios
                                            For Each filaAgente In dSet.Tables("Profesionales").Rows
                                                If Not filaAgente("firma") Is DBNull.Value AndAlso filaAgente("firma") = 1 Then
                                                    iId_Colegio = filaAgente("Id_Entidad")
                                                    sCadenaFuncionesDocumento = filaAgente("Ids_Funciones")
                                                    sIds_Funcionarios = filaAgente("nif")

                                                    If System.Array.IndexOf(sCadenaFuncionesDocumento.Split(","c), CStr(iId_Funcion)) <> -1 Then
                                                        bExisteCondicionFuncionResultado = True
                                                        If dSet.Tables("Firmas").Select(sCadena & " And nif_en_archivo = '" & sIds_Funcionarios & "'").Length = 0 Then
                                                            bResultFuncion = False
                                                            If filaFirma("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            'BUSCAMOS ENTRE LOS QUE FIRMAN EL DOCUMENTO DESDE solicitantes
                                            For Each filaAgente In dSet.Tables("Encargantes").Rows
                                                If Not filaAgente("firma") Is DBNull.Value AndAlso filaAgente("firma") = 1 Then
                                                    iId_Colegio = filaAgente("Id_Entidad")
                                                    sCadenaFuncionesDocumento = filaAgente("Ids_Funciones")

                                                    If System.Array.IndexOf(sCadenaFuncionesDocumento.Split(","c), CStr(iId_Funcion)) <> -1 Then
                                                        bExisteCondicionFuncionResultado = True
                                                        If dSet.Tables("Firmas").Select(sCadena & " And Id_Entidad = " & iId_Colegio).Length = 0 Then
                                                            bResultFuncion = False
                                                            If filaFirma("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                                                                Exit For
                                                            End If
                                                        End If

                                                    End If
                                                End If
                                            Next

                                            ' A function that no signing agent holds counts as not
                                            ' met. When it is mandatory, it also fails the file.
                                            If Not bExisteCondicionFuncionResultado Then
                                                'SI NO EXISTE AÚN LA FUNCION O ES OBLIGATORIA O NO EXISTE Y ES OPCIONAL
                                                bResultFuncion = False
                                                If filaFirma("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then
                                                    bFirmadoArchivo = False
                                                End If

                                            End If

                                            ' A satisfied optional function accepts the file at
                                            ' once and ends the function loop, overriding failures
                                            ' found on earlier rows, unless a mandatory function
                                            ' has failed.
                                            If bResultFuncion Then
                                                If filaFirma("firma") = TiposRequerimientosFirmaAchivosFuncion.Puede AndAlso Not bFaltaFirmaObligatoria Then
                                                    bFirmadoArchivo = True
                                                    Exit For
                                                End If

                                            Else
                                                ' Any unmet function fails the file for now and adds
                                                ' its code to the observations. The code is read
                                                ' from the folder's function table; for a Visado
                                                ' procedure that table holds it, because absent
                                                ' functions were skipped above. A later satisfied
                                                ' optional function can still accept the file unless
                                                ' a mandatory one has failed.
                                                bFirmadoArchivo = False
                                                If filaFirma("firma") = TiposRequerimientosFirmaAchivosFuncion.FirmaObligatoria Then bFaltaFirmaObligatoria = True
                                                sObservaciones &= " " & oDtFunciones.Select("Id_Funcion= " & iId_Funcion)(0)("codigo") & ", "

                                            End If

                                        Next
                                    End If
                                End If
                                ' Only failures add a result row; accepted files leave nothing in
                                ' dtResult.
                                If bFirmadoArchivo Then
                                Else
                                    filaResult = dtResult.NewRow
                                    bResult = False
                                    filaResult("Resultado") = 0
                                    If fila("id_Entidad") Is DBNull.Value Then
                                        sCadena = ResourcesPool.GetString("TextArchivoNoFirmado")
                                    Else
                                        ' The observations end with ", ". Dropping the last
                                        ' character removes the trailing space before the list is
                                        ' appended to the incorrect-signature text.
                                        sObservaciones = sObservaciones.Substring(0, sObservaciones.Length - 1)
                                        sCadena = ResourcesPool.GetString("TextFirmaArchivoIncorrecta") & sObservaciones
                                    End If
                                    filaResult("Id_Archivo") = iId_Archivo
                                    filaResult("Carpeta") = filaWorkflow("Titulo")
                                    ' The file column shows the path as the folder title, a
                                    ' backslash and the file title.
                                    filaResult(TAG_ARCHIVO) = filaWorkflow("Titulo") & "\" & fila("Titulo")
                                    filaResult("Observaciones") = sCadena

                                    dtResult.Rows.Add(filaResult)

                                End If
                            End If
                        Next


                    End If

                End If

            Next
            Return bResult
        Catch excLog As LogSavedException
            Throw excLog
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns True, which makes the caller skip the function, only for a Visado procedure whose
    ''' folder function table has no row for that function. In every other case it reaches the end
    ''' and returns the Boolean default, False.
    ''' </summary>
    Private Function ComprobarSiHayExcepcionParaLaFuncion(ByVal dtFuncionesCarpeta As DataTable, ByVal iIdVisadoTramite As tiposTramite, ByVal iIdFuncion As Integer) As Boolean
        Try
            If iIdVisadoTramite = tiposTramite.Visado Then
                'comprobamos si hay que aplicar excepcion
                If dtFuncionesCarpeta.Select("id_funcion=" & iIdFuncion).Length = 0 Then
                    Return True
                End If

            End If

        Catch excLog As LogSavedException
            Throw excLog
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally

        End Try
    End Function
#End Region

#End Region

End Class
