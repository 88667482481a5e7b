' Code behind the expediente form: it prepares the form when it opens and updates it when the
' language changes. On load, the form either reads a stored expediente into the controls and
' switches to view mode, or starts a new one: it generates the general and archive codes from the
' entry date and the user's delegation, begins from an empty DataSet and switches to edit mode.
' After either branch, shared checks set the layout, the menu permissions, and (outside TORNERA)
' the antecedent, linked-query and expurgo indicators. ChangeLanguage reapplies the captions,
' reloads the documents when their count has changed and refills the type combos after a language
' switch. State is shared through m_dSetExpediente, the language fields and the document-model
' flags.
Imports vb = Microsoft.VisualBasic
Imports Gui.Forms
Imports Generic.Resources
Imports System.Windows.Forms
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.DataManager
Imports Hd = SolteVan.ComponentesDeServidor.RegistroDocumental.TablasHD
Imports Pd = Generic.DataManager.ParameterData
Imports System.Data.SqlDbType
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Generic.Log
Imports Gui
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad

''' <summary>
''' Clase fuente de las funcionalidades de un expediente
''' </summary>
Partial Public Class FormExpedienteCode

#Region " Constantes "

    ''' <summary>
    ''' An IdExpediente equal to -1 means the form is creating an expediente rather than showing a
    ''' stored one; Load, ChangeLanguage and the menu-permission check all branch on this value.
    ''' </summary>
    Private Const ID_NUEVO_EXPEDIENTE As Integer = -1

#Region " Constantes de los combos "
    Private Const TIPOS_EXPEDIENTES_ESTATUS As String = "TIPOS_Expedientes_Estatus"
    Private Const TIPOS_EXPEDIENTES_CLASES_ENCARGO As String = "TIPOS_Expedientes_Clases_Encargo"
    Private Const TIPOS_EXPEDIENTES_TRABAJOS As String = "TIPOS_Expedientes_Trabajos"
    Private Const TIPOS_EXPEDIENTES_TARIFAS As String = "TIPOS_Expedientes_Tarifas"
    Private Const TIPOS_EXPEDIENTES_ATRIBUTOS As String = "TIPOS_Expedientes_Atributos"
    Private Const TIPOS_ENCARGANTES As String = "Tipos_Encargantes"
    Private Const TIPOS_TIPOLOGIAS As String = "Tipos_Tipologias"
#End Region
    Private Const COLUMNA_JOIN_ATRIBUTOS As String = "Id_Atributo"
    Private Const TIPOS_ENCARGANTES_OBRA_OFICIAL As String = "TiposEncargantesObraOficial"

#Region "Constantes de expediente"
    Private Const NOMBRE As String = "Nombre"
    Private Const ID_ESTATUS As String = "Id_Estatus"
    Private Const ID_CLASE_ENCARGO As String = "Id_Clase_Encargo"
    Private Const ID_TRABAJO As String = "Id_Trabajo"
    Private Const ID_TARIFA As String = "Id_Tarifa"
    Private Const ID_EXPEDIENTE As String = "Id_Expediente"
    Private Const EXPEDIENTE_CODIGO As String = "Expediente_Codigo"
    Private Const EXPEDIENTE_CODIGO_ARCHIVO As String = "Expediente_Codigo_Archivo"
    Private Const EXPEDIENTE_CODIGO_ESTUDIO As String = "Expediente_Codigo_Estudio"
    Private Const FECHA_ENTRADA As String = "Fecha_Entrada"
    Private Const FECHA_CIERRE As String = "Fecha_Cierre"
    Private Const TITULO As String = "Titulo"
    Private Const OBSERVACIONES As String = "Observaciones"
    Private Const ID_TIPO_ENCARGANTE As String = "Id_Tipo_Encargante"
    Private Const ID_TIPOLOGIA As String = "Id_Tipologia"
    Private Const ID_DELEGACION_ALMACEN As String = "Id_delegacion_Almacen"
    Private Const ANTECEDENTE As String = "Antecedente"
    Private Const ID_ATRIBUTO As String = "Id_Atributo"
    Private Const VALOR As String = "Valor"
#End Region

    Private Const ID_COLEGIADO As String = "id_colegiado"
    Private Const ID_DOCUMENTO As String = "id_documento"
    Private Const ID_ENTIDAD As String = "id_entidad"
    Private Const ID_TIPO_ORGANISMO As String = "TipoOrganismo"

    Private Const ENTIDAD_PERSONA As Integer = -1
    Private Const ENTIDAD_COLEGIO As Integer = 5
    Private Const ENTIDAD_DELEGACION As Integer = 6
    Private Const ENTIDAD_BANCO As Integer = 7
    Private Const ENTIDAD_OFICINA As Integer = 8

    Public Const KEY_PREGUNTA_CONDICION_NUEVO_DOC As String = "TextCondicionGuardarNuevoDocumento"
    Public Const KEY_PREGUNTA_CREAR_NUEVO_DOC As String = "TextDeseaGuardarNuevoDocumento"

    Private Const INDEX_imgIconoDocumentoNoEditable As Integer = 0
    Private Const INDEX_imgIconoDocumentoEditable As Integer = 1
    Private Const INDEX_imgIconoDocumentoRetenido As Integer = 2
    Private Const INDEX_imgIconoDocumentoRetenidoEnvioAbierto As Integer = 3
    Private Const INDEX_imgIconoDocumentoRetenidoEnvioCerrado As Integer = 4
    Private Const INDEX_imgIconoDocumentoVisado As Integer = 5
    Private Const INDEX_imgIconoDocumentoPreparadoParaRetirar As Integer = 6
    Private Const INDEX_imgIconoDocumentoRetirado As Integer = 7
    Private Const INDEX_imgIconoDocumentoCorregidoEnvioCerradoBmp As Integer = 8
    Private Const INDEX_imgIconoColegiadoConDeudas As Integer = 0
#End Region

#Region " Variables Miembro "

    Private m_frmMeFormExpediente As FormExpediente

    'DataSets para guardar las variables
    Friend m_dSetExpediente As DataSet
    Friend m_dSetDirecciones As DataSet
    Private m_dSetTipos As DataSet
    Private m_HayExpedientesRelacionados As Boolean
    ''' <summary>
    ''' Language in effect when the combos were last filled; ChangeLanguage compares it with
    ''' ResourcesPool.ActualLanguage to decide whether the combos must be filled again.
    ''' </summary>
    Private m_iCurrentLanguage As Generic.Resources.LanguagesClass.Languages
    ''' <summary>
    ''' Stays False until ChangeLanguage first fills the type combos; while it is False that method
    ''' skips the document-count check and always fills the combos.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean

    ''' <summary>
    ''' Resource names that InicializarImageList loads in order, so image i in ImageListDirecciones
    ''' comes from entry i; with a single name, the list ends with one image at index 0.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = New String() {"imgRefCatastral"}
    Private oImageList As System.Windows.Forms.ImageList

    Private m_bFormLoad As Boolean
    Private m_dSetTiposAsistente As DataSet
    Private m_dSetDatosAsistente As DataSet

#End Region

#Region " Eventos "

    Public Event FormShow As FormShowEventHandler

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Constructor estándar con formulario GUI declarado en el mismo ensamblado
    ''' </summary>
    ''' <param name="frmFormExpediente">Formulario GUI vinculado</param>
    Public Sub New(ByRef frmFormExpediente As FormExpediente)
        MyBase.New()
        Try
            m_frmMeFormExpediente = frmFormExpediente
            ' Form identifier built from the id: id 125 gives "Exp125", and a new expediente gives
            ' "Exp-1".
            m_frmMeFormExpediente.FormId = "Exp" & m_frmMeFormExpediente.IdExpediente
            ' Captured at construction so that the first later comparison in ChangeLanguage can
            ' detect a language switch.
            m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
        Catch eLogSaved As LogSavedException
            ' Errors that are already logged pass through unchanged; any other error is logged
            ' remotely and replaced by LogSavedException, so callers do not log it again. Every
            ' method here follows this pattern.
            Throw eLogSaved
        Catch exc As Exception
            Client.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Document-model flags. The new-model flag is reset just before
    ''' ComprobarTipoExpedienteEnNuevoModelo and read straight after it. The old-model flag decides
    ''' the layout in CambiarControlesDeExpedienteDeNuevaGuia.
    ''' </summary>
    Private m_bHayDocumentosNuevoModelo As Boolean
    Private m_bHayDocumentosAntiguoModelo As Boolean

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Carga los datos de un expediente en el formulario
    ''' </summary>
    Friend Sub FormExpediente_Load()
        Dim objExpediente As Expediente
        Dim tortafenBD As New CacheBDCliente

        Try


            ' carga los datos del expediente que nos pasan por Id_Expediente(Si lo hay)
            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frmMeFormExpediente.labelCodigoArchivo.Visible = False
                m_frmMeFormExpediente.WinTextBoxCodigoArchivo.Visible = False
                m_frmMeFormExpediente.labelAlmacen.Left = m_frmMeFormExpediente.labelCodigoArchivo.Left
                m_frmMeFormExpediente.labelAlmacen.Width += 1
                m_frmMeFormExpediente.ComboBoxAlmacen.Left = m_frmMeFormExpediente.labelAlmacen.Left + m_frmMeFormExpediente.labelAlmacen.Width
                m_frmMeFormExpediente.labelAlmacen.BringToFront()
                m_frmMeFormExpediente.ComboBoxAlmacen.BringToFront()
            End If

            ' Runs before either branch, so values that a branch sets afterwards take precedence
            ' over these defaults.
            SeleccionarValoresPorDefecto()
            If m_frmMeFormExpediente.IdExpediente <> ID_NUEVO_EXPEDIENTE Then

                ' Stored expediente: the data is fetched and pushed into the controls before the
                ' mode change, and the documents are listed after the form properties are set.
                CargarDataSetExpediente()

                CargarDataSetExpedienteEnControles()

                ' Suspending layout around the mode change lets all the control changes be laid
                ' out in a single pass.
                m_frmMeFormExpediente.SuspendLayout()
                m_frmMeFormExpediente.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormExpediente.ResumeLayout()

                EstablecerPropiedadesFormulario("existente")
                MostrarDatosDeDocumentos(True)

                'Rev. 08/10/2010
                MostrarOcultarTipoTrabajoSegunnuevomodelo()
            Else
                MostrarDatosDeDocumentos(False)
                m_frmMeFormExpediente.Text = ResourcesPool.GetString("TextNuevoExpediente")
                objExpediente = New Expediente
                ' Se seleccionan por defecto los valores.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    SeleccionarValoresTrabajoUsuario()
                End If
                ' The entry date goes through a short date string and back to Date, which drops
                ' the time of day before both codes are requested for the user's delegation.
                m_frmMeFormExpediente.CodigoExpediente = objExpediente.GetCodigoGeneralNuevoExpediente(CType(m_frmMeFormExpediente.WinDateTimePickerEntrada.Value.ToShortDateString, Date), EvlaRex.EstadoDeUsuario.CodigoDelegacion)
                m_frmMeFormExpediente.WinTextBoxCodigo.Text = m_frmMeFormExpediente.CodigoExpediente
                m_frmMeFormExpediente.CodigoArchivoExpediente = objExpediente.GetCodigoArchivoNuevoExpediente(CType(m_frmMeFormExpediente.WinDateTimePickerEntrada.Value.ToShortDateString, Date), EvlaRex.EstadoDeUsuario.CodigoDelegacion)
                m_frmMeFormExpediente.WinTextBoxCodigoArchivo.Text = m_frmMeFormExpediente.CodigoArchivoExpediente
                ' 0 is the fallback. The override below takes the first two characters of the
                ' archive code as a delegation code; any exception there, such as Substring on a
                ' code shorter than two characters, leaves the combo at 0.
                m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue = 0 '0 = sin almacen
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    Try
                        m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue = DameIdDelegacionDeCodigo(m_frmMeFormExpediente.CodigoArchivoExpediente.Substring(0, 2))
                    Catch ex As Exception
                        'se ignora esta excepcion
                    End Try
                End If


                ' A new expediente starts from an empty DataSet, and InicializaNuevosAtributos
                ' runs against it before the controls are filled.
                m_dSetExpediente = New DataSet
                InicializaNuevosAtributos()
                CargarDataSetExpedienteEnControles()
                If ComponentesDeServidor.Constantes.TORNERA Then
                    ' Under TORNERA the storage comes from the cached value of the
                    ' Id_delegacion_Almacen attribute instead of from the archive code.
                    m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue = tortafenBD.DameValorDeAtributo(ID_DELEGACION_ALMACEN)
                End If
                ' tras cargar en controles el estado por defecto (consulta), llamamos a ChangeDisplayMode
                ' que pondra los controles en modo edicion

                m_frmMeFormExpediente.SuspendLayout()
                m_frmMeFormExpediente.ChangeDisplayMode(DisplayModes.Edit)
                m_frmMeFormExpediente.ResumeLayout()
                ' Set after the mode change, so a new expediente opens without the job type combo
                ' whatever ChangeDisplayMode did to it.
                m_frmMeFormExpediente.WinComboBoxTipoTrabajo.Visible = False
                EstablecerPropiedadesFormulario("nuevo")
            End If
            ' Runs for both stored and new expedientes. The antecedent, linked-query and expurgo
            ' checks below run only outside TORNERA.
            CambiarControlesDeExpedienteDeNuevaGuia()
            ComprobarHabilitacionPermisosMenu()
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                m_frmMeFormExpediente.gridAtributos.Properties.RowHeaders = False
                ComprobarMostrarIconoAntecedente()
                ComprobarConsultasVinculadas()
                ComprobarExpurgo()
            End If

            ' The label is grey in both branches; only its text and its visibility change
            ' elsewhere.
            m_frmMeFormExpediente.WinLabelTipoObraAutorizacionMunicipal.ForeColor = Drawing.Color.Gray

        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch exc As Exception
            Client.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            objExpediente = Nothing
            tortafenBD = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows the expurgo link when the expediente DataSet has the
    ''' Expedientes_Expurgo_Seleccionables table with at least one row. It only ever turns the link
    ''' on, so a missing or empty table leaves the link as it was.
    ''' </summary>
    Private Sub ComprobarExpurgo()
        Try
            If Not m_dSetExpediente.Tables("Expedientes_Expurgo_Seleccionables") Is Nothing Then
                If m_dSetExpediente.Tables("Expedientes_Expurgo_Seleccionables").Rows.Count > 0 Then
                    m_frmMeFormExpediente.WinLinkLabeInfoExpurgo.Visible = True
                End If
            End If
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch exc As Exception
            Client.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' The progress bar stays visible only for a stored expediente with old-model documents. For
    ''' old-model documents, the typology, encargante and observations controls are widened to the
    ''' width of the job type combo.
    ''' </summary>
    Private Sub CambiarControlesDeExpedienteDeNuevaGuia()
        Try
            If Not (m_bHayDocumentosAntiguoModelo) Or m_frmMeFormExpediente.IdExpediente = ID_NUEVO_EXPEDIENTE Then
                m_frmMeFormExpediente.WinProgressBarFases.Visible = False
            End If
            If m_bHayDocumentosAntiguoModelo Then

                m_frmMeFormExpediente.WinComboTreeTipologia.Width = m_frmMeFormExpediente.WinComboBoxTipoTrabajo.Width
                m_frmMeFormExpediente.WinComboTreeTipoEncargante.Width = m_frmMeFormExpediente.WinComboBoxTipoTrabajo.Width
                m_frmMeFormExpediente.WinTextBoxObservaciones.Width = m_frmMeFormExpediente.WinComboBoxTipoTrabajo.Width

            End If
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch exc As Exception
            Client.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Chooses between the information label and the job type combo, always giving them opposite
    ''' visibility. The label is shown when new-model documents exist or when
    ''' bEntradaEnVigorNuevoCalculoComplejidad accepts the entry date; otherwise the combo is shown.
    ''' </summary>
    Private Sub MostrarOcultarTipoTrabajoSegunnuevomodelo()
        Try
            ' Cleared first, so only the call on the next line can make the test below see True.
            m_bHayDocumentosNuevoModelo = False
            m_frmMeFormExpediente.WinLabelTipoObraAutorizacionMunicipal.Text = ComprobarTipoExpedienteEnNuevoModelo()
            If m_bHayDocumentosNuevoModelo OrElse Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(m_frmMeFormExpediente.WinDateTimePickerEntrada.Value) Then
                m_frmMeFormExpediente.WinLabelTipoObraAutorizacionMunicipal.Visible = True
                ' Moves the label to the top of the z-order so controls that overlap it cannot
                ' hide it.
                m_frmMeFormExpediente.WinLabelTipoObraAutorizacionMunicipal.BringToFront()
                m_frmMeFormExpediente.WinComboBoxTipoTrabajo.Visible = False
            Else
                m_frmMeFormExpediente.WinLabelTipoObraAutorizacionMunicipal.Visible = False
                m_frmMeFormExpediente.WinComboBoxTipoTrabajo.Visible = True
            End If
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch exc As Exception
            Client.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ImageListDirecciones from scratch at 16x16, adding one bitmap per resource name;
    ''' oImageList keeps a reference to the same list.
    ''' </summary>
    Private Sub InicializarImageList()
        Dim oImage As System.Drawing.Image
        Dim i As Integer

        Try
            oImageList = m_frmMeFormExpediente.ImageListDirecciones
            m_frmMeFormExpediente.ImageListDirecciones.Images.Clear()
            m_frmMeFormExpediente.ImageListDirecciones.ImageSize = New System.Drawing.Size(16, 16)
            For i = 0 To oArrayRecursosImagenes.Length - 1
                oImage = ResourcesPool.GetBitmap(oArrayRecursosImagenes(i))
                m_frmMeFormExpediente.ImageListDirecciones.Images.Add(oImage)
            Next
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch exc As Exception
            Client.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Applies the user's delegation permissions to the controls and menus. Under TORNERA it also
    ''' locks editing once any listed document has a value in its fifth column.
    ''' </summary>
    Private Sub ComprobarHabilitacionPermisosMenu()
        Try
            'Deshabilita opciones del menú dependiendo de los permisos del usuario
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' If no archive code is set, the delegation code falls back to "VD"; otherwise it
                ' is the first two characters of the archive code, the same prefix Load uses for
                ' the storage combo.
                Dim codDelegacion As String = "VD"
                If Not (m_frmMeFormExpediente.CodigoArchivoExpediente Is Nothing) Then
                    codDelegacion = m_frmMeFormExpediente.CodigoArchivoExpediente.Substring(0, 2)
                End If
                ' Without edit permission for that delegation, the consultation mode is applied
                ' with False, even for a new expediente. With permission, it is applied with True
                ' only to stored expedientes, and new ones are left untouched.
                If Not Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(codDelegacion) Then

                    ' los de provincial no tienen permiso de edición
                    ' pero si pueden crear expedientes
                    ControlesModoConsultaDelegacion(False)

                Else
                    If m_frmMeFormExpediente.IdExpediente <> ID_NUEVO_EXPEDIENTE Then
                        ControlesModoConsultaDelegacion(True)
                    End If
                End If

                ' The resynchronise menu is disabled when the configured CodDelegacionDigital,
                ' read as a number, equals the user's numeric delegation code and the expediente's
                ' delegation code differs from the user's DelegacionCodigo.
                If Not m_frmMeFormExpediente.WinMenuDocumentosResincronizar Is Nothing AndAlso _
                    CDbl(System.Configuration.ConfigurationSettings.AppSettings.Item("CodDelegacionDigital")) = EvlaRex.EstadoDeUsuario.CodigoDelegacion And _
                    codDelegacion <> EvlaRex.EstadoDeUsuario.DelegacionCodigo Then
                    m_frmMeFormExpediente.WinMenuDocumentosResincronizar.Enabled = False
                End If
            End If


            If ComponentesDeServidor.Constantes.TORNERA Then
                Dim i As Integer
                ' Each item is a document row, and SubItems(4) is its fifth column. A single
                ' non-empty value disables both edit menus, and nothing in the loop enables them
                ' again.
                For i = 0 To m_frmMeFormExpediente.WinListViewDocumentos.Items().Count - 1
                    If m_frmMeFormExpediente.WinListViewDocumentos.Items.Item(i).SubItems(4).Text <> "" Then
                        m_frmMeFormExpediente.WinMenuEditarDatos.Enabled = False
                        m_frmMeFormExpediente.WinMenuEditarDirecciones.Enabled = False
                    End If
                Next
            End If
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch exc As Exception
            Client.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' 'Pone la interfaz acorde con el idioma seleccionado 
    ''' </summary>
    Friend Sub ChangeLanguage()
        Dim objExpediente As Expediente
        Try
            ' Captions depend on whether the expediente is new, so they are reapplied on every
            ' call.
            If Not m_frmMeFormExpediente.IdExpediente = ID_NUEVO_EXPEDIENTE Then
                EstablecerPropiedadesFormulario("existente")
            Else
                EstablecerPropiedadesFormulario("nuevo")
            End If

            'Sube o baja los documentos si ha cambiado el número de documentos del expediente.
            If m_bLenguajeCargado Then
                objExpediente = New Expediente
                If Not m_dSetExpediente Is Nothing AndAlso _
                    Not (objExpediente.GetNumeroDocumentosEnExpediente(m_frmMeFormExpediente.IdExpediente) = _
                    m_frmMeFormExpediente.WinListViewDocumentos.Items.Count) Then
                    ' Repaints the form before the wait cursor is set and the slow reload starts.
                    m_frmMeFormExpediente.Refresh()
                    m_frmMeFormExpediente.Cursor = Cursors.WaitCursor
                    Refrescar()
                    m_frmMeFormExpediente.Cursor = Cursors.Default
                End If
            End If

            ' The combos are filled on the first call and after each language switch. The controls
            ' are reloaded from the DataSet only if it exists, the combos were already loaded
            ' before this call, and the form has finished loading.
            If m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse Not m_bLenguajeCargado Then
                CargarCombosDeTipos()
                If Not m_dSetExpediente Is Nothing And m_bLenguajeCargado And m_frmMeFormExpediente.m_bYaFormLoad Then
                    CargarDataSetExpedienteEnControles()
                End If

                ' Recorded only after the combos are filled, so a failure above leaves the old
                ' language in place and the next call tries again.
                m_iCurrentLanguage = ResourcesPool.ActualLanguage
                m_bLenguajeCargado = True
            End If

            ' Until m_bYaFormLoad is set, the method stops here and skips the addresses and the
            ' job type visibility.
            If Not m_frmMeFormExpediente.m_bYaFormLoad Then
                Exit Sub
            End If

            CargarDataSetDireccionesEnControles()

            'Rev. 08/10/2010
            MostrarOcultarTipoTrabajoSegunnuevomodelo()
        Catch eLogSaved As LogSavedException
            Throw eLogSaved
        Catch exc As Exception
            Client.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            objExpediente = Nothing
        End Try
    End Sub
#End Region

End Class
