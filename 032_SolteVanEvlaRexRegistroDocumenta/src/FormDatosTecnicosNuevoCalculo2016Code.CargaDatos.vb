' Loads the technical data of a document into the form and works out the lists that drive the
' surfaces grid. CargaDataSetDatosTecnicos fills m_dSetDatosTecnicos from the server component.
' The type tables in m_dSetTipos come through the client cache, and the use table for the entry
' year is named in m_sTablaDeTiposUsos. From these, CargaUsosDocumento and CargaUsosVivienda build
' m_UsosActivos and m_UsosVivienda before the grid is loaded. Refrescar runs the full sequence and
' RefrescarSuperficies runs only the surface part. Every method reports failure the same way: the
' error is logged remotely once and then surfaces as a LogSavedException.
Imports System.Text
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Text.RegularExpressions
Imports SolteVan.ComponentesDeServidor


Partial Public Class FormDatosTecnicosNuevoCalculo2016Code

#Region "declaraciones"

#End Region

#Region "Metodos Formulario"
    ''' <summary>
    ''' Only re-evaluates which grid columns are shown for the reform case, so the editable surfaces
    ''' match the controls on screen.
    ''' </summary>
    Private Sub ModificarValoresSuperficiesImportadasParaCoherenciaConControlesEnPantalla()
        Try
            'Cada vez que visualizamos llamamos a esta funcion para poder ver las superficies editables
            MostrarOcultarColumnaGridEsReforma()

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged further down, so it is rethrown
            ' unchanged. Any other exception is first written to the remote log and then replaced
            ' by a LogSavedException, so an error is logged only once as it climbs through the
            ' nested calls.
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Shows at most one informative message, and only for documents with title id 83 or 84. It
    ''' checks whether the expediente already has a document with title id 34. If it does, only
    ''' title 84 gets the "exists" message; if it does not, only title 83 gets the "does not exist"
    ''' message. Every other combination shows nothing.
    ''' </summary>
    Private Sub Mensajes()

        Dim objDocumento As ComponentesDeServidor.RegistroDocumental.Documento

        Try

            ' Not applies only to TORNERA, so two things must both hold: that constant is false
            ' and the baremación is not yet confirmed.
            If Not ComponentesDeServidor.Constantes.TORNERA And m_bBaremacionConfirmada = False Then
                If m_oFrm.IdTituloDocumento = 83 Or m_oFrm.IdTituloDocumento = 84 Then
                    objDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
                    If objDocumento.bComprobarSiExisteDocumentosConIdTitulos(m_iIdExpediente, CStr(34)) Then
                        'Obtenemos un mensaje que nos diga que es proyecto final de contruccion 
                        If m_oFrm.IdTituloDocumento = 84 Then
                            Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageExisteProyectoBasico"))
                            ' Repaints the form after the modal message box closes.
                            m_oFrm.Refresh()

                        End If

                    Else
                        'Obtenemos un mensaje que nos diga que debe presentar primero, que debe de ver el proyecto de obra
                        If m_oFrm.IdTituloDocumento = 83 Then
                            Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageNoExisteProyectoBasico"))
                            m_oFrm.Refresh()

                        End If

                    End If

                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objDocumento = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Full reload of the form from the database. m_bRefrescando stays True for the whole reload
    ''' and is cleared in Finally, even when a step fails. Order matters: the technical DataSet
    ''' comes first because every later step reads m_dSetDatosTecnicos. The uses must exist before
    ''' the surfaces are transformed and shown in the grid.
    ''' </summary>
    Friend Sub Refrescar()

        Dim objCache As New CacheBDCliente

        Try

            m_oFrm.SuspendLayout()
            m_bRefrescando = True
            ' Turns the security-margin check off before any control is filled during the reload.
            m_bComprobarMargenSeguridad = False


            CargaDataSetDatosTecnicos()

            ' The plant and use type tables depend on the document's Fecha_Entrada and are loaded
            ' only on the first call; later refreshes reuse what is already in m_dSetTipos.
            ' m_dSetTipos must already exist, and CargaDataSetTipos creates it.
            If Not m_bFormLoad Then
                ' Adds to m_dSetTipos the plant types in the current language that are valid on
                ' the entry date, read from the first row of the document table.
                objCache.DameTablaSelect(m_dSetTipos, TABLA_TIPOS_PLANTAS, dbCmdSelectPlantasVigentesSegunFecha(Generic.Resources.ResourcesPool.ActualLanguage, m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("Fecha_Entrada")))
                CargarTiposUsosSegunFechaEntrada()
            End If


            'Carga el arraylist de usos en la entidad
            CargaUsosDocumento()
            ' Both use lists are rebuilt before TransformaDataSetSuperficies and
            ' CargarGridSuperficies run.
            CargaUsosVivienda()

            ' Para transformar los datos de la base de datos en datos que puedan presentarse en el grid de superficies (Padding)  
            TransformaDataSetSuperficies()

            'Refresca los valores de los controles con los valores del entidad
            RellenarControles()

            CargarGridSuperficies()

            'Actualizamos la informacion de datos tecnicos que no corresponde a superficies
            CargaDatosTecnicos()

            'Antes de ver si puedo imprimir o reimprimir el documento compruebo si ha confirmado la baremacion
            ComprobarConfirmacionBaremacion()

            ' Runs after the baremación check, so both confirmation states are known before
            ' complexity and prices are examined.
            ComprobarConfirmacionDatosEconomicosYVisado()

            'Comprobamos si, antes de cargar los precios y los datos manuales, la complejiidad es fija
            ComprobarComplejidadYPrecioFijos()

            '2019 mostrar 
            MostrarCheckHayElementosSoloEnvolvente(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada"))

            ' Runs after the visibility step: the checkbox is shown only from 2019, and here its
            ' checked state is set from the singular elements.
            ComprobarCheckHayElementosSoloEnvolvente(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada"))

            ' Pairs with the SuspendLayout at the start, so all control changes are laid out once.
            m_oFrm.ResumeLayout()
            'Para que no se repinte el grid de continuo
            m_oFrm.GridSuperficies.Refresh()
            ' Clears the current surface selection and marks the first load as done, so the next
            ' Refrescar skips reloading the date-dependent type tables.
            m_iIdSuperficie = 0
            m_oFrm.LabelSuperficiesModificadas.ForeColor = Color.Blue
            m_bFormLoad = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_bRefrescando = False
        End Try

    End Sub
    ''' <summary>
    ''' Lighter reload used when only the surfaces change. It re-reads the DataSet, the uses and the
    ''' grid, but leaves the other controls, the confirmation checks and the m_bFormLoad and
    ''' m_bRefrescando flags untouched.
    ''' </summary>
    Friend Sub RefrescarSuperficies()
        Try
            m_oFrm.SuspendLayout()
            CargaDataSetDatosTecnicos()

            'Carga el arraylist de usos en la entidad
            CargaUsosDocumento()
            CargaUsosVivienda()

            ' Para transformar los datos de la base de datos en datos que puedan presentarse en el grid de superficies (Padding)  
            TransformaDataSetSuperficies()
            CargarGridSuperficies()

            m_oFrm.ResumeLayout()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Replaces m_dSetDatosTecnicos with what GetTrabajosSuperficies returns for the current
    ''' expediente, document and language; the empty DataSet created first is discarded at once.
    ''' </summary>
    Private Sub CargaDataSetDatosTecnicos()

        Dim oDatos As ComponentesDeServidor.RegistroDocumental.DatosTecnicos

        Try
            m_dSetDatosTecnicos = New DataSet
            oDatos = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos()
            m_dSetDatosTecnicos = oDatos.GetTrabajosSuperficies(m_iIdExpediente, m_iIdDocumento, Generic.Resources.ResourcesPool.ActualLanguage)

            ' The document table needs at least one row. With none, the read fails and the caller
            ' receives a LogSavedException.
            m_iIdTipoDocumentoTitulo = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("id_tipo_documento_titulo")

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDatos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new m_dSetTipos, so any table added to it earlier, including the plant and use
    ''' tables from Refrescar, is discarded. It loads the reason, thematic-group, coefficient and
    ''' format type tables through the cache and then fills the combos from them.
    ''' </summary>
    Private Sub CargaDataSetTipos()
        Dim objCache As New CacheBDCliente
        Dim x As Integer
        Dim sTablaTipoLicencia As String
        Dim objDatosTecnicos As ComponentesDeServidor.RegistroDocumental.DatosTecnicos

        Try
            m_dSetTipos = New DataSet
            objCache.DameTablaEnIdioma(m_dSetTipos, TIPOS_MOTIVOS_HONORARIOS_MANUALES, "Id_Motivo", Generic.Resources.ResourcesPool.ActualLanguage)
            ' The reason combo is bound only after its language table has been loaded into
            ' m_dSetTipos.
            CargarCombo(TIPOS_MOTIVOS_HONORARIOS_MANUALES, "NOMBRE", "Tipos_Baremacion_Motivos_Honorarios_Manuales.Id_Motivo", m_oFrm.comboMotivo, m_dSetTipos)
            objCache.DameTabla(m_dSetTipos, TABLA_TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS)
            objCache.DameTabla(m_dSetTipos, TABLA_TIPOS_COEFICIENTES)
            objCache.DameTablaEnIdioma(m_dSetTipos, TABLA_TIPOS_FORMATOS, "Id_Formato", Generic.Resources.ResourcesPool.ActualLanguage, "", "TIPOS_Formatos.Id_Formato")
            RellenarComboTipoTramite()
            RellenarComboTiposGruposObra()
            RellenarComboTiposAutorizacionMunicipal()
            RellenarComboFasesDocumentacion()
            RellenarComboUsoCaracteristico()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objCache = Nothing
            objDatosTecnicos = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Loads the use types that apply on the document's entry date and records, for each use, the
    ''' work-use type it belongs to.
    ''' </summary>
    Private Sub CargarTiposUsosSegunFechaEntrada()
        Dim i As Integer
        Dim objCache As New CacheBDCliente
        Dim sQuery As String

        Try

            sQuery = Utilidades.sQueryTiposUsos(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada"))

            ' The table name carries the entry year. An entry date in 2019 gives TABLA_TIPOS_USO
            ' followed by "2019", so each year keeps its own table in m_dSetTipos. Fecha_Entrada
            ' is read as an Object, so .year is resolved at run time.
            m_sTablaDeTiposUsos = TABLA_TIPOS_USO & m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0)("Fecha_Entrada").year.ToString
            objCache.DameTablaSelect(m_dSetTipos, m_sTablaDeTiposUsos, sQuery)
            ' Localizar los identificadores de los diferentes usos de las superficies que deben presentarse
            m_lUsos = New Collection
            For i = 0 To m_dSetTipos.Tables(m_sTablaDeTiposUsos).Rows.Count - 1
                ' The collection stores id_tipo_trabajo_uso keyed by the row's ID. A repeated ID
                ' makes Add throw, which ends as a LogSavedException.
                m_lUsos.Add(m_dSetTipos.Tables(m_sTablaDeTiposUsos).Rows(i).Item("id_tipo_trabajo_uso"), m_dSetTipos.Tables(m_sTablaDeTiposUsos).Rows(i).Item("ID"))
            Next

            ' Almacenar el nombre de la columna correspondiente a la superficie envolvente
            m_sNombreColumnaSuperficieEnvolvente = ""
            ' The envelope column is the ID of the first use whose id_tipo_trabajo_uso is 1. It
            ' stays empty when no such use exists for that year.
            If m_dSetTipos.Tables(m_sTablaDeTiposUsos).Select("id_tipo_trabajo_uso = 1").Length > 0 Then
                m_sNombreColumnaSuperficieEnvolvente = CStr((m_dSetTipos.Tables(m_sTablaDeTiposUsos).Select("id_tipo_trabajo_uso = 1"))(0)("ID"))
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objCache = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Shows the checkbox only for entry dates from 2019 onward: 31 Dec 2018 hides it and 1 Jan
    ''' 2019 shows it.
    ''' </summary>
    Private Sub MostrarCheckHayElementosSoloEnvolvente(ByVal dtFechaEntrada As DateTime)
        Try
            If dtFechaEntrada.Year >= 2019 Then
                m_oFrm.CheckBoxHayElementosSoloEnvolvente.Visible = True
            Else
                m_oFrm.CheckBoxHayElementosSoloEnvolvente.Visible = False
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Both flags are reset first, so for dates before 2019 they stay False and the checkbox is
    ''' cleared. From 2019, element 14 with valor 1 sets type 1 and element 15 with valor 1 sets
    ''' type 2. For example, rows (14,0) and (15,1) set only type 2, and the checkbox is checked
    ''' because either flag is enough.
    ''' </summary>
    Private Sub ComprobarCheckHayElementosSoloEnvolvente(ByVal dtFechaEntrada As DateTime)
        Try
            m_bSoloEnvolventeTipo1 = False
            m_bSoloEnvolventeTipo2 = False
            If dtFechaEntrada.Year >= 2019 Then

                If m_dSetDatosTecnicos.Tables("ElementosSingulares").Rows.Count > 0 Then
                    If m_dSetDatosTecnicos.Tables("ElementosSingulares").Select("valor=1 and id_elemento_singular=" & (14).ToString).Length > 0 Then
                        m_bSoloEnvolventeTipo1 = True
                    End If
                    If m_dSetDatosTecnicos.Tables("ElementosSingulares").Select("valor=1 and id_elemento_singular=" & (15).ToString).Length > 0 Then
                        m_bSoloEnvolventeTipo2 = True
                    End If
                Else
                    m_bSoloEnvolventeTipo2 = False
                    m_bSoloEnvolventeTipo1 = False

                End If
            End If

            If m_bSoloEnvolventeTipo2 Or m_bSoloEnvolventeTipo1 Then
                m_oFrm.CheckBoxHayElementosSoloEnvolvente.Checked = True
            Else
                m_oFrm.CheckBoxHayElementosSoloEnvolvente.Checked = False
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when this is not a new document and the substantial-modifications option
    ''' is selected. Every other case reaches the end of the function and returns False, the Boolean
    ''' default.
    ''' </summary>
    Private Function ComprobarSonModificacionesSustanciales() As Boolean
        Try
            If m_oFrm.CheckBoxNuevoDocumento.Checked = False And m_oFrm.rbtModificacionesSustanciales.Checked Then
                Return True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Builds the SQL for plant types in the given language that are valid on the date.
    ''' Fecha_Inicial must be strictly earlier and Fecha_Final must be null or strictly later, so a
    ''' plant whose Fecha_Inicial equals the entry date is left out. Dates are written with the
    ''' DBCache database's literal format, so the text matches that engine.
    ''' </summary>
    Public Function dbCmdSelectPlantasVigentesSegunFecha(ByVal iIdioma As Integer, ByVal dtFechaEntrada As DateTime) As String
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder
            sb.Append("Select T.id_Tipo_Planta, i.nombre ")
            sb.Append("FROM Tipos_Baremacion_Plantas T ")
            sb.Append("INNER JOIN Tipos_Baremacion_Plantas_Idiomas I On T.Id_Tipo_Planta = I.Id_Tipo_Planta ")
            sb.Append(" WHERE id_Idioma = " & iIdioma & " ")
            sb.Append(" And ")
            sb.Append("(( Fecha_Inicial < " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " )")
            sb.Append(" And( Fecha_Final Is NULL ")
            sb.Append(" Or Fecha_Final > " & Generic.Databases.Database.Item("DBCache").QueryLiteral.FromDateTime(dtFechaEntrada) & " ))")
            sb.Append(" ORDER BY T.id_Tipo_Planta")

            Return sb.ToString
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sb = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reads Nivel1, Nivel2 and Nivel3 of the current tipología and joins them, with null parts
    ''' treated as empty. The result is mandatory when the joined code starts with the prefix stored
    ''' under the configuration key. For example, levels "1", "2" and null give "12", which matches
    ''' a prefix "1". A missing key leaves the result False.
    ''' </summary>
    Private Function bCompruebaEsObligatorioNumViviendasSegunTipologia(ByVal id_tipologia As Integer) As Boolean
        Dim dSet As DataSet
        Dim objCache As CacheBDCliente
        Dim sConcatenacionTipologia As String
        Dim sTipologiasObligatorias As String
        Dim isObligatorio As Boolean

        Try
            dSet = New DataSet
            objCache = New CacheBDCliente
            objCache.DameTablaSelect(dSet, TIPOS_EXPEDIENTES_TIPOLOGIAS, sQueryTiposDeTipologia(id_tipologia))
            If Not dSet Is Nothing Then
                If dSet.Tables(0).Rows.Count > 0 Then
                    sConcatenacionTipologia = IsNull(dSet.Tables(0).Rows(0).Item(0), "").ToString & IsNull(dSet.Tables(0).Rows(0).Item(1), "").ToString & IsNull(dSet.Tables(0).Rows(0).Item(2), "").ToString  'Concatenar Nivel1 + Nivel2 + Nivel3 que corresponde al codigo de la tipología

                    sTipologiasObligatorias = System.Configuration.ConfigurationSettings.AppSettings(KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS) 'la key del .config donde estan las tipologías que obligan a informar numeroviviendas
                    If Not sTipologiasObligatorias Is Nothing Then
                        ' el Numero de viviendas es obligatorio para aquellas aquellos c-campos de las tablas Tipos_Expedientes_Tipologias 
                        ' donde estan lon primeros caracteres 
                        If sConcatenacionTipologia.Length >= sTipologiasObligatorias.Length AndAlso sConcatenacionTipologia.Substring(0, sTipologiasObligatorias.Length) = sTipologiasObligatorias Then
                            isObligatorio = True
                        End If
                    End If
                End If
            End If
            ' The tipología match counts only when the work also needs surfaces. And evaluates
            ' bTrabajoRequiereSuperficies even when isObligatorio is already False.
            If isObligatorio And bTrabajoRequiereSuperficies() Then
                isObligatorio = True
            Else
                isObligatorio = False
            End If

            Return isObligatorio
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objCache = Nothing
        End Try

    End Function

    ''' <summary>
    '''  Puede estar definido por configuracion que en determinados tipos de documentos es obligatorio informar el numero de viviendas
    ''' </summary>
    ''' <param name="idTipoDocumentoTitulo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function bCompruebaEsObligatorioViviendasSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean

        Dim dSet As DataSet
        Dim objCache As CacheBDCliente
        Dim idTitulosObligatorios As String
        Dim isObligatorio As Boolean


        Try
            isObligatorio = False
            dSet = New DataSet
            objCache = New CacheBDCliente

            ' The configuration value is a comma-separated list of title ids. In VB a missing key
            ' compares equal to "", so both a missing key and an empty value skip the query and
            ' give False. Any row returned means the title is in the list.
            idTitulosObligatorios = System.Configuration.ConfigurationSettings.AppSettings(TIPOS_DOCUMENTOS_VIVIENDAS_OBLIGATORIAS) 'la key del .config donde estan los titulos
            If idTitulosObligatorios <> "" Then
                objCache.DameTablaSelect(dSet, "TIPOS_Documentos_Titulos", sQueryEstaIdTipoDocumentoTituloEnTipos(CStr(idTipoDocumentoTitulo), idTitulosObligatorios))
                If Not dSet Is Nothing Then
                    If dSet.Tables(0).Rows.Count > 0 Then
                        isObligatorio = True
                    End If
                End If
            End If


            Return isObligatorio
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objCache = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Reads Proporcion_PE from the first row of the titles table loaded in m_dSetDatosTecnicos and
    ''' returns True only when it equals 1. A null value makes CInt fail, which ends as a
    ''' LogSavedException.
    ''' </summary>
    Private Function bCompruebaEsObligatorioPEMSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Try

            Return CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Proporcion_PE")) = 1

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' The list of ids goes through sFiltrarIdsNumericos, so only integer tokens reach the IN
    ''' clause. The title id is appended as given, and callers pass it as CStr of an Integer. The
    ''' query returns a row only when that id is both in the list and equal to the given id.
    ''' </summary>
    Private Function sQueryEstaIdTipoDocumentoTituloEnTipos(ByVal iIdTipoDocumentoTitulo As String, ByVal sIdTipos As String) As String
        Try
            Dim sb As New StringBuilder(168)
            sb.Append("Select *  ")
            sb.Append(" FROM  TIPOS_documentos_titulos ")
            sb.Append(" WHERE ")
            sb.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  In (" & sFiltrarIdsNumericos(sIdTipos) & ")")
            sb.Append(" And TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " & iIdTipoDocumentoTitulo.ToString)

            Return sb.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Only the row with a null Fecha_Final is read, which is the tipología currently in force. The
    ''' caller reads the three levels by position, so the column order here must stay Nivel1,
    ''' Nivel2, Nivel3.
    ''' </summary>
    Private Function sQueryTiposDeTipologia(ByVal id_tipologia_expediente As Integer) As String
        Try
            Dim sb As New StringBuilder(168)
            sb.Append("Select T.Nivel1, T.Nivel2, T.Nivel3   ")
            sb.Append(" FROM Tipos_Expedientes_Tipologias T")
            sb.Append(" WHERE ")
            sb.Append(" T.Id_Tipologia = " & id_tipologia_expediente.ToString)
            sb.Append(" And T.Fecha_Final Is Null ")

            Return sb.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Builds exactly the same text as sQueryEstaIdTipoDocumentoTituloEnTipos.
    ''' </summary>
    Private Function sQueryEstaIdTipoDocumentoTituloEnIdTipos(ByVal iIdTipoDocumentoTitulo As String, ByVal sIdTipos As String) As String
        Try
            Dim sb As New StringBuilder(168)
            sb.Append("Select *  ")
            sb.Append(" FROM  TIPOS_documentos_titulos ")
            sb.Append(" WHERE ")
            sb.Append(" TIPOS_Documentos_Titulos.id_tipo_documento_titulo  In (" & sFiltrarIdsNumericos(sIdTipos) & ")")
            sb.Append(" And TIPOS_Documentos_Titulos.id_tipo_documento_titulo= " & iIdTipoDocumentoTitulo.ToString)

            Return sb.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ' Deja solo los identificadores numericos de la lista separada por comas
    Private Function sFiltrarIdsNumericos(ByVal sIdTipos As String) As String
        ' Splits on commas, trims each token and keeps only those made of an optional minus sign
        ' followed by digits, then joins them again with commas. For example, " 3, 05 ,a,-2"
        ' becomes "3,05,-2", and Nothing becomes "".
        Dim lIds As New List(Of String)
        If sIdTipos Is Nothing Then Return ""
        For Each sId As String In sIdTipos.Split(","c)
            If Regex.IsMatch(sId.Trim, "^-?\d+$") Then lIds.Add(sId.Trim)
        Next
        Return String.Join(",", lIds)
    End Function

#End Region

#Region "Rellenar los datos del formulario en la entidad DatosTecnicos"


    ''' <summary>
    ''' Rebuilds m_UsosActivos from scratch with the distinct Uso_Corto values of surface rows that
    ''' have no Fecha_Eliminacion, in the order they first appear. Contains compares the values, so
    ''' a use repeated on several rows is added only once.
    ''' </summary>
    Private Sub CargaUsosDocumento()
        Dim row As DataRow
        Dim row_array As DataRow()

        Dim i As Integer

        Try

            'Para saber si es un documento de Tipo Agrupado o es un Documento sin Varios Usos
            m_UsosActivos = New ArrayList

            ' Obtenemos todos los usos activos del documento 
            For Each row In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows

                If row("Fecha_Eliminacion") Is DBNull.Value Then
                    If (Not (m_UsosActivos.Contains(row("Uso_Corto")))) Then
                        m_UsosActivos.Add(row("Uso_Corto"))
                    End If
                End If
            Next


            ' The fallback applies only when the surfaces table has no rows at all. If rows exist
            ' but every one is deleted, the list stays empty. In the fallback, each use of the
            ' year's table with orden above 0 and visible equal to 1 is added by its ID.
            If m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows.Count = 0 Then

                'Si no hay superficies de algun uso, presentamos todos aquellos usos que son del trabajo
                'hasta que se indique la superficie para la que no es del trabajo
                row_array = m_dSetTipos.Tables(m_sTablaDeTiposUsos).Select("orden>0 And visible=1 ")

                If row_array.GetLength(0) > 0 Then
                    For i = 0 To row_array.GetLength(0) - 1
                        m_UsosActivos.Add(row_array(i).Item("ID"))
                    Next
                End If

            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds m_UsosVivienda from the configuration value split on semicolons, keeping each token
    ''' as text without trimming. If the key is missing, Split is called on Nothing and the caller
    ''' receives a LogSavedException.
    ''' </summary>
    Private Sub CargaUsosVivienda()
        Try
            Dim usosviviendas As String
            Dim listausos As String()
            usosviviendas = System.Configuration.ConfigurationSettings.AppSettings(KEY_USO_VIVIENDA)
            listausos = usosviviendas.Split(";")
            m_UsosVivienda = New ArrayList
            For Each usos As String In listausos
                m_UsosVivienda.Add(usos)

            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region
End Class
