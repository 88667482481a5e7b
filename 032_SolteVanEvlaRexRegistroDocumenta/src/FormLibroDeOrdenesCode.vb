' Drives a form that shows and edits the Libro_Ordenes entries of one expediente; the form passes
' its load, button, menu and navigation events to the Friend methods here. On load, a column
' description is built in m_oTablesManagerData, the matching rows (this expediente, Fecha_Final
' null) are fetched from DBCentral into m_dSetLibroOrdenes, and the first row, if any, is shown.
' The navigation control's 1-based record number picks the row, and moving past the last record
' starts a new order whose number and id come from the server. Guardar either inserts that new row
' or writes the controls back into the current row, and both paths save through the same tables
' manager. ModoConsulta and ModoEdicion switch controls and context menu items, PermisosDelegacion
' and the TORNERA constant narrow what stays enabled, and Imprimir can mark an entry as printed
' before building the printable content.
Imports System.Data.SqlClient
Imports System.Text
Imports Generic.Databases
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.InformesEImpresion

''' <summary>
''' Holds all state for one open form instance: the loaded rows, which row is shown, whether a new
''' order is being entered, and the data shown as defaults for new orders.
''' </summary>
Public Class FormLibroDeOrdenesCode

#Region "CONSTANTES" 'Cadenas de texto de clases externas
    Private MSG_ERROR_FECHA_LIBRO_ORDENES As Object = "TextNoFechaLibroOrdenes"
#End Region

#Region "DECLARACIONES"
    '''''''''''''''''''''''''''''''''''''''
    ' Generales
    '''''''''''''''''''''''''''''''''''''''
    Private m_frmMeFormLibroDeOrdenes As FormLibroDeOrdenes
    ''' <summary>
    ''' Describes the table, its columns and its filters, and after CargarDataSetLibroOrdenes its
    ''' dTable points at the loaded table, so SaveTable writes back whatever rows were changed or
    ''' added there.
    ''' </summary>
    Private m_oTablesManagerData As Generic.DataManager.Client.TablesManagerData
    ''' <summary>
    ''' Rebuilt from scratch on every load, so after Eliminar reloads, any row references taken from
    ''' the previous DataSet no longer belong to the displayed data.
    ''' </summary>
    Private m_dSetLibroOrdenes As DataSet

    Private m_iUltimoRecordVisualizado As Integer
    ''' <summary>
    ''' 1-based position of the shown row, kept in step with the navigation control; the DataTable
    ''' row is always read at m_iRowIndiceActual - 1, and 0 means no row is shown.
    ''' </summary>
    Private m_iRowIndiceActual As Integer
    ''' <summary>
    ''' Row count of the loaded table; a navigation record number above it is taken as the add-new
    ''' slot.
    ''' </summary>
    Private m_iNumRows As Integer
    ''' <summary>
    ''' Chooses the save path in WinButtonGuardar_Click: True inserts a new row, False updates the
    ''' row at m_iRowIndiceActual.
    ''' </summary>
    Private m_bNuevaOrden As Boolean

    ''' <summary>
    ''' Stays False until FormLibroDeOrdenes_Load finishes, so navigation events raised while the
    ''' form is still being set up load nothing.
    ''' </summary>
    Private m_bYaFormLoad As Boolean
    ''' <summary>
    ''' Rebuilt by LeerContenidoImprimible on each print, from the current control values.
    ''' </summary>
    Private m_oContenidoImprimible As InformesEImpresion.ContenidoImprimible
    ''' <summary>
    ''' Id_Orden of the shown row, or, while a new order is being entered, the id reserved by
    ''' NuevoNumeroOrdenAnual that GuardarNuevaOrden stores in the new row.
    ''' </summary>
    Private m_iIdOrden As Integer

    ''' <summary>
    ''' Copy of the colegiados table given to the constructor; AñadirCamposPorDefecto reads its
    ''' firma, nombre and NombreColegiadoEnSociedad columns to fill the architect box.
    ''' </summary>
    Private m_dTableNuevosColegiados As DataTable
    ''' <summary>
    ''' Copy of the encargantes table; every row's nombre is joined into the owner box for new
    ''' orders.
    ''' </summary>
    Private m_dTableNuevosEncargantes As DataTable

    ''' <summary>
    ''' Title copied into TextBoxTitulo for every new order.
    ''' </summary>
    Private sNuevoTitulo As String

    'Delegación
    Private m_sSituacion As String

    ''' <summary>
    ''' Two-character delegation code read at load; compared with the first two characters of
    ''' CodigoArchivoExpediente. It stays Nothing when TORNERA is True or no delegation row is
    ''' found.
    ''' </summary>
    Private m_sDelegacionCodigo As String

#End Region

#Region "CONSTANTES TABLAS"
    'Imagen
    Private Const IMAGEN_LOGO_TORTAFEN As String = "logoTORTAFEN"

    'Tablas
    Private Const TABLA_LIBRO_ORDENES As String = "Libro_Ordenes"

    'Campos de las tablas
    Private Const CAMPO_ID_EXPEDIENTE As String = "Id_Expediente"
    ''' <summary>
    ''' Column names of Libro_Ordenes; the same names are registered in ConfiguraTablesManagerData
    ''' and read or written by the load and save methods, so a rename must change all of them
    ''' together.
    ''' </summary>
    Private Const CAMPO_NUM_ORD_ANUAL As String = "Num_Ord_Anual"
    Private Const CAMPO_TITULO As String = "Titulo"
    Private Const CAMPO_FECHA_EXPEDICION As String = "Fecha_Expedicion"
    Private Const CAMPO_FECHA_INICIO_OBRA As String = "Fecha_Inicio_Obra"
    Private Const CAMPO_APAREJADOR As String = "Aparejador"
    Private Const CAMPO_CONSTRUCTOR As String = "Constructor"
    Private Const CAMPO_ARQUITECTO As String = "Arquitecto"
    Private Const CAMPO_PROPIETARIO As String = "Propietario"
    Private Const CAMPO_IMPRESION As String = "Impresion"
    ''' <summary>
    ''' Identity and primary key column; for new orders its value is taken from m_iIdOrden rather
    ''' than generated when the row is saved.
    ''' </summary>
    Private Const CAMPO_ID_ORDEN As String = "Id_Orden"
    Private Const CAMPO_NUM_ORD As String = "Orden"
    Private Const CAMPO_NUM_ORD_ACTIVOS As String = "Orden_Activos"

    Private Const CAMPO_FECHA_LICENCIA As String = "Fecha_Licencia"
    Private Const CAMPO_FECHA_FINALIZACION As String = "Fecha_Finalizacion"
    Private Const CAMPO_FECHA_RECEPCION_TORTAFEN As String = "Fecha_recepcion_TORTAFEN"

    ''' <summary>
    ''' Only used as a filter: loaded rows must have this column null.
    ''' </summary>
    Private Const CAMPO_FECHA_FINAL As String = "Fecha_Final"

    Private Const CAMPO_COORDINADOR_SS As String = "Coordinador_SS"

    ''' <summary>
    ''' Filled only for new rows, from the server call in GuardarNuevaOrden, together with Orden and
    ''' Orden_Activos.
    ''' </summary>
    Private Const CAMPO_CODIGO_BASE As String = "Codigo_Base"

#End Region

    'Fechas
    Private Const ID_FICTICIA As Integer = -1

    'Opciones del menú contextual
    Private Const EDITAR_INDEX As Integer = 0
    ''' <summary>
    ''' The context menu is reached as Item(EDITAR_INDEX).Item(x): EDITAR_INDEX picks the first
    ''' group, and these three indexes pick the edit, print and delete entries inside it.
    ''' </summary>
    Private Const IMPRIMIR_INDEX As Integer = 1
    Private Const ELIMINAR_INDEX As Integer = 2

    '#Region "CONSTRUCTOR"
    Public Sub New(ByRef frmLibroDeOrdenes As FormLibroDeOrdenes, _
                   ByVal dTableColegiados As DataTable, _
                   ByVal dTableEncargantes As DataTable, _
                   ByVal sTitulo As String, _
                   ByVal sSituacion As String)
        ' Keeps the form reference and copies of the two tables; nothing is loaded here,
        ' FormLibroDeOrdenes_Load does that.
        Try

            m_frmMeFormLibroDeOrdenes = frmLibroDeOrdenes
            ' DataTable.Copy gives independent tables, so later changes by the caller to its own
            ' tables do not change the defaults used here.
            m_dTableNuevosColegiados = dTableColegiados.Copy
            m_dTableNuevosEncargantes = dTableEncargantes.Copy
            sNuevoTitulo = sTitulo
            m_sSituacion = sSituacion
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub
    '#Region "FUNCIONES"

    Friend Sub FormLibroDeOrdenes_Load()

        ' Full (re)load: reads the delegation code, sets up and fills the data, shows the first
        ' row or an empty form, sets the navigation range, then applies user and delegation
        ' limits. Eliminar calls it again to refresh after a delete.
        Try
            'Obtengo la delegación
            If (SolteVan.ComponentesDeServidor.Constantes.TORNERA = False) Then
                ' The delegation lookup runs only when TORNERA is False; the id comes from the
                ' CodDelegacionDigital setting in the application configuration.
                Dim oCacheBDCliente As New CacheBDCliente
                Dim dSet As New DataSet
                oCacheBDCliente.DameTabla(dSet, "Datos_Entidades_Colegios_Delegaciones", _
                                           "id_entidad_delegacion=" & _
                                           System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital"))
                ' With no matching row m_sDelegacionCodigo keeps its previous value (Nothing on
                ' first load), and then the Substring comparison in
                ' ControlesModoConsultaDelegacion does not match, so printing stays off for users
                ' without delegation rights.
                If dSet.Tables("Datos_Entidades_Colegios_Delegaciones").Rows.Count > 0 Then
                    m_sDelegacionCodigo = dSet.Tables("Datos_Entidades_Colegios_Delegaciones").Rows(0)("Codigo_Delegacion")
                End If
            End If

            ' ConfiguraTablesManagerData must run before CargarDataSetLibroOrdenes, which passes
            ' the tables, columns and filters it builds to the server query.
            With m_frmMeFormLibroDeOrdenes

                'Configuro los Table Data para realizar la consulta
                ConfiguraTablesManagerData()

                'Hago la carga del DataSet para obtener las Ordenes
                CargarDataSetLibroOrdenes()

                CargarSituacion()

                .TextboxCodigoExpediente.Text = m_frmMeFormLibroDeOrdenes.CodigoExpediente

                ' The row count is taken after the reload, so it reflects any delete just done by
                ' Eliminar.
                m_iNumRows = m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows.Count

                If m_iNumRows > 0 Then

                    ' Shows the first row; index 1 maps to DataTable row 0.
                    m_iRowIndiceActual = 1
                    CargarRowLibroOrdenes(m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows(m_iRowIndiceActual - 1))


                    ' Navigation runs from 1 to the row count, e.g. 3 rows give records 1 to 3,
                    ' and moving to 4 starts a new order in the navigation handler.
                    .RecordNavigationControlLOrdenes.MinRecord = 1
                    .RecordNavigationControlLOrdenes.CurrentRecord = 1
                    .RecordNavigationControlLOrdenes.MaxRecord = m_iNumRows
                    m_bNuevaOrden = False
                    ModoConsulta()

                Else
                    ' With no rows the range is 0 to 0 and m_bNuevaOrden is True, so Guardar
                    ' inserts; ModoConsulta also disables edit, delete and print because
                    ' m_iNumRows is 0.
                    LimpiarControles()
                    .RecordNavigationControlLOrdenes.MinRecord = 0
                    .RecordNavigationControlLOrdenes.CurrentRecord = 0
                    .RecordNavigationControlLOrdenes.MaxRecord = m_iNumRows
                    m_bNuevaOrden = True
                    ModoConsulta()

                End If

                ' Set only after the navigation range and current record are assigned, so those
                ' assignments do not load rows through the handler during the first load.
                m_bYaFormLoad = True

                ' Users without bPermiso are forced into view mode after ModoConsulta has run.
                If Not m_frmMeFormLibroDeOrdenes.bPermiso Then
                    m_frmMeFormLibroDeOrdenes.ChangeDisplayMode(DisplayModes.View)
                End If

            End With

            ' Runs last so its delegation limits override the menu state that ModoConsulta just
            ' enabled.
            PermisosDelegacion()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Switches to edit mode for the shown row; clearing m_bNuevaOrden makes Guardar update that
    ''' row instead of inserting.
    ''' </summary>
    Friend Sub Editar_Click()

        Try
            ModoEdicion()
            m_bNuevaOrden = False

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation showing the order number, deletes the order by expediente and
    ''' m_iIdOrden on the server, and reloads everything only when the call returns a count above
    ''' zero; the reload returns the view to the first record.
    ''' </summary>
    Friend Sub Eliminar()

        Try

            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBorrarLibroOrdenes") & _
            " " & m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text, _
            System.Windows.Forms.MessageBoxButtons.OKCancel) = DialogResult.OK Then

                Dim oExpediente As New ComponentesDeServidor.RegistroDocumental.Expediente

                If oExpediente.BorrarLibroDeOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, _
                                 m_iIdOrden) > 0 Then
                    Me.FormLibroDeOrdenes_Load()
                End If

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
    ''' Throws away the edits by reloading the stored row at m_iRowIndiceActual, or clearing the
    ''' controls when it is 0. While a new order is entered the navigation handler leaves
    ''' m_iRowIndiceActual alone, so with 3 rows, moving to record 4 and cancelling shows row index
    ''' 2 again and puts the navigation back to 3.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()

        Try
            With m_frmMeFormLibroDeOrdenes

                'La selección y el recordNavigation está en el row actual: el row anterior
                If m_iRowIndiceActual > 0 Then

                    CargarRowLibroOrdenes(m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows(m_iRowIndiceActual - 1))

                Else
                    LimpiarControles()
                End If

                .RecordNavigationControlLOrdenes.CurrentRecord = m_iRowIndiceActual

                ModoConsulta()

            End With
            ' Cancelling always leaves the form in the update path, including when a new order was
            ' abandoned.
            m_bNuevaOrden = False

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Saves either a new order or changes to the shown one, then allows adding again.
    ''' </summary>
    Friend Sub WinButtonGuardar_Click()

        Try
            If m_bNuevaOrden Then
                GuardarNuevaOrden()
                ' GuardarNuevaOrden has already set m_iNumRows to the new row count, so this
                ' points at the appended last row: 3 rows become 4, and index 4 reads DataTable
                ' row 3.
                m_iRowIndiceActual = m_iNumRows

            Else
                GuardarCambios()
                ' Reloading after the save shows the values as stored, e.g. an empty title becomes
                ' DBNull and is shown empty. When a check fails, GuardarCambios writes nothing and
                ' this reload brings the stored values back.
                CargarRowLibroOrdenes(m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows(m_iRowIndiceActual - 1))
                ModoConsulta()

            End If

            m_frmMeFormLibroDeOrdenes.RecordNavigationControlLOrdenes.AllowAddNew = True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Before printing, when TORNERA is False and the entry is not yet marked as printed, it offers
    ''' to mark it; confirming may replace a negative order number with a new one from the server,
    ''' then sets the check and saves. The print configuration form is then opened with content
    ''' built from the controls.
    ''' </summary>
    Friend Sub Imprimir()

        Try
            'Marcamos el libro de órdenes como impreso
            'Estudio : no hay libro de Ordenes para estudio
            If (SolteVan.ComponentesDeServidor.Constantes.TORNERA = False) Then
                If Not m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked Then
                    'preguntamos si desea marcarlo como impreso
                    Dim result = WinMsgForm.ShowQuestion _
                        (ResourcesPool.GetString("TextMessageDeseaMarcarLibroOrdenesComoImpreso"), _
                         System.Windows.Forms.MessageBoxButtons.YesNo)

                    If result = System.Windows.Forms.DialogResult.Yes Then

                        Me.m_frmMeFormLibroDeOrdenes.Refresh()

                        If IsNumeric(m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text) Then
                            ' The Text is converted to a number for the comparison; only a
                            ' numeric, negative value is replaced by a new annual number from the
                            ' server.
                            If m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text < 0 Then
                                'obtengo un número de orden anual definitivo
                                Call NuevoNumeroAnual()
                            End If
                        End If

                        'Cambiamos el estado del check
                        With m_frmMeFormLibroDeOrdenes.checkBoxImpreso
                            ' The check is set before GuardarCambios so that the Impresion column
                            ' is written as 1; GuardarCambios also saves the number that may have
                            ' just been replaced.
                            .Checked = True
                            'Actualizamos en el DataSet
                            GuardarCambios()
                            ModoConsulta()
                        End With

                    End If

                    Me.m_frmMeFormLibroDeOrdenes.Refresh()
                End If
            End If

            'leemos el contenido a imprimir
            LeerContenidoImprimible()

            'visualizamos
            Dim iModoImpresion As Integer = 1 '1- modo Order Book,2- modo hoja
            ' Print mode 1 is passed with the form's print preview document, the content built
            ' above, and the user's entity id and delegation code from EstadoDeUsuario.
            m_frmMeFormLibroDeOrdenes.OnFormShow(New InformesEImpresion.FormConfiguracionImpresion(iModoImpresion, _
                                                        m_frmMeFormLibroDeOrdenes.PrintPreviewDialogLibroOrdenes.Document, _
                                                        m_oContenidoImprimible, _
                                                        EstadoDeUsuario.IdEntidadUsuario, _
                                                        EstadoDeUsuario.CodigoDelegacion), _
                                                        True)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Fills a new ContenidoImprimible with labelled values read from the controls and the
    ''' situación string. The second argument of AñadirLinea is 0 for both the order number and the
    ''' expediente and 7 for both dates; in each pair the second call has a non-zero last argument
    ''' (57 and 46).
    ''' </summary>
    Private Sub LeerContenidoImprimible()
        Try
            m_oContenidoImprimible = New ContenidoImprimible


            With m_oContenidoImprimible

                'imagen del logo del COAGE
                .Imagen = ResourcesPool.GetBitmap("imgPegatina")

                'reducimos el interlineado para que quepa más información en menos líneas
                .dInterlineado = 1.3 'antes el interlineado por defecto era 1.4

                'rellenamos otros campos con los datos recibidos por parámetros
                'cabecera
                .AñadirLinea(TABLA_LIBRO_ORDENES, 0, ResourcesPool.GetString _
                                ("TextNumeroOrden"), Me.m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text, 0)
                'numero del expediente
                .AñadirLinea(TABLA_LIBRO_ORDENES, 0, ResourcesPool.GetString _
                                ("TextExpediente") & ":", Me.m_frmMeFormLibroDeOrdenes.CodigoExpediente, 57)
                'titulo
                .AñadirLinea(TABLA_LIBRO_ORDENES, 1, ResourcesPool.GetString _
                                ("TextObra"), Me.m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text, 0)
                'situación
                .AñadirLinea(TABLA_LIBRO_ORDENES, 2, ResourcesPool.GetString _
                                ("TextSituacionEtiquetasExpediente"), m_sSituacion, 0)
                'propietario
                .AñadirLinea(TABLA_LIBRO_ORDENES, 3, ResourcesPool.GetString _
                                ("TextPropietario"), Me.m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text, 0)
                'Arquitecto corresponsable
                .AñadirLinea(TABLA_LIBRO_ORDENES, 4, ResourcesPool.GetString _
                                ("TextArquitectoLibroOrden"), Me.m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text, 0)
                'Aparejador corresponsable
                .AñadirLinea(TABLA_LIBRO_ORDENES, 5, ResourcesPool.GetString _
                                ("TextAparejador"), Me.m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text, 0)

                'constructor
                .AñadirLinea(TABLA_LIBRO_ORDENES, 6, ResourcesPool.GetString _
                                ("TextConstructor"), Me.m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text, 0)

                'Fecha de expedición
                'Fecha de inicio 
                If Me.m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Checked = True Then
                    ' An unchecked picker still holds a date, so a single space is passed instead
                    ' of its Text; that keeps the unset expedition date from being printed.
                    .AñadirLinea(TABLA_LIBRO_ORDENES, 7, ResourcesPool.GetString _
                                    ("TextFechaExpedicion"), Me.m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Text, 0)

                Else
                    .AñadirLinea(TABLA_LIBRO_ORDENES, 7, ResourcesPool.GetString _
                                    ("TextFechaExpedicion"), " ", 0)
                End If

                ' Same rule for the start date: only a checked picker's Text is printed.
                If Me.m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = True Then
                    .AñadirLinea(TABLA_LIBRO_ORDENES, 7, ResourcesPool.GetString _
                                    ("TextFechaInicioObra"), Me.m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Text, 46)

                Else
                    .AñadirLinea(TABLA_LIBRO_ORDENES, 7, ResourcesPool.GetString _
                                    ("TextFechaInicioObra"), " ", 46)
                End If


            End With
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' e.Record is the 1-based record number. A number above m_iNumRows means the add-new slot, so
    ''' a new order is started; a number from 1 up loads that row, switches to view mode and applies
    ''' delegation limits again. Record 0 loads nothing. Nothing happens before load has finished.
    ''' </summary>
    Friend Sub RecordNavigationControlLOrdenes_CurrentRecordChanged(ByVal e As Syncfusion.Windows.Forms.CurrentRecordEventArgs)

        Try
            With Me.m_frmMeFormLibroDeOrdenes

                If (m_bYaFormLoad) Then
                    Dim iCurrRecord As Integer = e.Record

                    'Situación si es nuevo record añadido no existente
                    If iCurrRecord > m_iNumRows Then
                        ' m_iRowIndiceActual is left unchanged here, which lets Cancelar go back
                        ' to the row shown before.
                        NuevaOrden()
                        AñadirCamposPorDefecto()
                    Else
                        If iCurrRecord > 0 Then
                            CargarRowLibroOrdenes(m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows(iCurrRecord - 1))
                            ModoConsulta()
                            ' ModoConsulta turns the menu entries back on, so the delegation
                            ' limits must be applied again after every row change.
                            PermisosDelegacion()
                        End If

                        'Tenemos que indicar qué registro estamos visualizando
                        m_iRowIndiceActual = iCurrRecord

                    End If

                End If

            End With

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Only the situación label is refreshed, because its text comes from the constructor and not
    ''' from the resource strings.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            Me.m_frmMeFormLibroDeOrdenes.WinLabelSituacionDato.Text = m_sSituacion

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

#Region "METODOS PRIVADOS"
    ''' <summary>
    ''' Describes the Libro_Ordenes query and save for the tables manager: Id_Orden as identity
    ''' primary key with a sequence named after the table, every other column as a plain column, and
    ''' two filters, Id_Expediente equal to the form's expediente and Fecha_Final null. Only rows
    ''' that pass both filters are loaded, and only the registered columns are read or written.
    ''' </summary>
    Private Sub ConfiguraTablesManagerData()

        Dim oTableManagerColumn As Generic.DataManager.TablesManagerColumn

        Try

            'Inicializamos el TableManager
            m_oTablesManagerData = New Generic.DataManager.Client.TablesManagerData
            m_oTablesManagerData.AddTable(TABLA_LIBRO_ORDENES, TABLA_LIBRO_ORDENES, 1)

            'Columna identificador de la Tabla
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_ID_ORDEN
                .TableName = TABLA_LIBRO_ORDENES
                .IsIdentity = True
                .IsPK = True
                .SequenceName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)


            'Columnas Id_Expediente
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_ID_EXPEDIENTE
                .TableName = TABLA_LIBRO_ORDENES
                ' The expediente id is concatenated into the filter text, giving e.g. "= 125" for
                ' expediente 125.
                .Filter = "= " & m_frmMeFormLibroDeOrdenes.IdExpediente
                .IsIdentity = False
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' Columna de Número de Órden en el Año
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_NUM_ORD_ANUAL
                .IsIdentity = True
                .TableName = TABLA_LIBRO_ORDENES
                .IsIdentity = False

            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            'Columna del numero de la orden dada por el tortafen diferente para cada orden
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_NUM_ORD
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn
            With oTableManagerColumn
                .ColumnName = CAMPO_NUM_ORD_ACTIVOS
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            'Columna Titulo
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn
            With oTableManagerColumn
                .ColumnName = CAMPO_TITULO
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' Columna de Fecha Expedición
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_FECHA_EXPEDICION
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' Columna de Fecha Inicio de obra
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_FECHA_INICIO_OBRA
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' Columna de Fecha de licencia
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_FECHA_LICENCIA
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' Columna de Fecha de Finalización
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_FECHA_FINALIZACION
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' Columna de Fecha recepción Tortafen
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_FECHA_RECEPCION_TORTAFEN
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' Columna de Fecha Final
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_FECHA_FINAL
                .IsPK = False
                ' Hides rows whose Fecha_Final is set; a row saved with one would no longer appear
                ' on the next load.
                .Filter = " IS NULL"
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            'Columna de aparejador corresponsable
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn
            With oTableManagerColumn
                .ColumnName = CAMPO_APAREJADOR
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            'Columna de constructor corresponsable
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_CONSTRUCTOR
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            'Columna de Arquitecto corresponsable
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn
            With oTableManagerColumn
                .ColumnName = CAMPO_ARQUITECTO
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            'Columna de Propietario
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn
            With oTableManagerColumn
                .ColumnName = CAMPO_PROPIETARIO
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            'Columna Coordinador_SS
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn
            With oTableManagerColumn
                .ColumnName = CAMPO_COORDINADOR_SS
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            'Columna codigo base
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn
            With oTableManagerColumn
                .ColumnName = CAMPO_CODIGO_BASE
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' Columna Impresion
            oTableManagerColumn = New Generic.DataManager.TablesManagerColumn

            With oTableManagerColumn
                .ColumnName = CAMPO_IMPRESION
                .IsPK = False
                .TableName = TABLA_LIBRO_ORDENES
            End With
            m_oTablesManagerData.AddColumn(oTableManagerColumn)

            ' The connected user is passed as the audit value for the saves done through this
            ' manager.
            m_oTablesManagerData.AuditDBValues = New Object() _
                                {EstadoDeUsuario.UsuarioConectado}

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Only the local reference is released; every column object has already been handed to
            ' the manager.
            oTableManagerColumn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Runs the configured query against the DBCentral connection and places the result in a new
    ''' DataSet under the name Libro_Ordenes, replacing any earlier DataSet.
    ''' </summary>
    Private Sub CargarDataSetLibroOrdenes()
        Dim oTablesManagerServer As Generic.DataManager.Server.TablesManagerServer
        Try
            oTablesManagerServer = New Generic.DataManager.Server.TablesManagerServer

            'DataSet que se va a usar para atacar la BBDD del servidor central
            m_dSetLibroOrdenes = New DataSet
            m_dSetLibroOrdenes.Tables.Add(oTablesManagerServer.GetTable _
                ("DBCentral", TABLA_LIBRO_ORDENES, m_oTablesManagerData.Tables, _
                m_oTablesManagerData.TablesOnlyForFilter, _
                 m_oTablesManagerData.Columns, _
                 m_oTablesManagerData.ColumnsOnlyForFilter))


            ' Both the form and the save calls must use this same table: GuardarNuevaOrden adds
            ' rows through dTable while the other methods read them through m_dSetLibroOrdenes.
            m_oTablesManagerData.dTable = m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES)


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oTablesManagerServer = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Shows one row in the controls. Controls are cleared first, so a null text column leaves an
    ''' empty box and a null date leaves the picker unchecked. Id_Orden and Num_Ord_Anual are read
    ''' without a DBNull check.
    ''' </summary>
    Private Sub CargarRowLibroOrdenes(ByVal dRow As DataRow)
        Try
            'Limpiamos los controles
            LimpiarControles()

            'Guardamos el identificador
            m_iIdOrden = dRow(CAMPO_ID_ORDEN)

            'Número de órden anual
            m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text = dRow(CAMPO_NUM_ORD_ANUAL)

            'Titulo
            If Not IsDBNull(dRow(CAMPO_TITULO)) Then
                m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text = dRow(CAMPO_TITULO)
            End If

            'Fecha de expedición
            If IsDBNull(dRow(CAMPO_FECHA_EXPEDICION)) Then
                m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Checked = False
            Else
                m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Checked = True
                m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value = dRow(CAMPO_FECHA_EXPEDICION)
            End If

            'Fecha de inicio de obra
            If IsDBNull(dRow(CAMPO_FECHA_INICIO_OBRA)) Then
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = False
            Else
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = True
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Value = dRow(CAMPO_FECHA_INICIO_OBRA)
            End If

            'Fecha de Licencia
            If IsDBNull(dRow(CAMPO_FECHA_LICENCIA)) Then
                m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Checked = False
            Else
                m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Checked = True
                m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Value = dRow(CAMPO_FECHA_LICENCIA)
            End If

            'Fecha de Finalización
            If IsDBNull(dRow(CAMPO_FECHA_FINALIZACION)) Then
                m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Checked = False
            Else
                m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Checked = True
                m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Value = dRow(CAMPO_FECHA_FINALIZACION)
            End If

            'Aparejador corresponsable
            If Not IsDBNull(dRow(CAMPO_APAREJADOR)) Then
                m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text = dRow(CAMPO_APAREJADOR)
            End If

            'Arquitecto corresponsable
            If Not IsDBNull(dRow(CAMPO_ARQUITECTO)) Then
                m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = dRow(CAMPO_ARQUITECTO)
            End If

            'Constructor corresponsable
            If Not IsDBNull(dRow(CAMPO_CONSTRUCTOR)) Then
                m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text = dRow(CAMPO_CONSTRUCTOR)
            End If

            'Propietario
            If Not IsDBNull(dRow(CAMPO_PROPIETARIO)) Then
                m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = dRow(CAMPO_PROPIETARIO)
            End If

            'CoordinadorSS
            If Not IsDBNull(dRow(CAMPO_COORDINADOR_SS)) Then
                m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text = dRow(CAMPO_COORDINADOR_SS)
            End If


            'Impresion
            If Not IsDBNull(dRow(CAMPO_IMPRESION)) Then
                ' Only the value 1 marks the entry as printed; a null Impresion leaves the check
                ' cleared by LimpiarControles.
                If dRow(CAMPO_IMPRESION) = 1 Then
                    'marcamos el check de impreso
                    m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = True
                Else
                    'desmarcamos el check de impreso
                    m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = False
                End If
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
    ''' Writes the controls into the row at m_iRowIndiceActual - 1 and saves it, but only when an
    ''' order number is present and the expedition year did not change. Unlike the dates and the
    ''' title, the name fields are saved as typed, so an empty box is stored as an empty string, not
    ''' null.
    ''' </summary>
    Private Sub GuardarCambios()
        Dim dRow As DataRow
        Try


            ' Compruebo que haya Número asignado
            If ComprobarCamposObligatorios() AndAlso ComprobarCambioAnoEnFechaExpedicion() Then

                ' Needs m_iRowIndiceActual of 1 or more; 0 would ask for row -1.
                dRow = m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows(m_iRowIndiceActual - 1)

                'Número de órden anual
                If IsNumeric(m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text) Then
                    ' A non-numeric number box leaves the stored annual number unchanged instead
                    ' of failing.
                    dRow(CAMPO_NUM_ORD_ANUAL) = CInt(m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text)
                End If

                'Fecha de expedición
                dRow(CAMPO_FECHA_EXPEDICION) = m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value

                'Fecha de inicio de obra
                If m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked Then
                    dRow(CAMPO_FECHA_INICIO_OBRA) = m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Value
                Else
                    dRow(CAMPO_FECHA_INICIO_OBRA) = DBNull.Value
                End If

                'Fecha de Licencia
                If m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Checked Then
                    dRow(CAMPO_FECHA_LICENCIA) = m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Value
                Else
                    dRow(CAMPO_FECHA_LICENCIA) = DBNull.Value
                End If

                'Fecha de Finalización
                If m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Checked Then
                    dRow(CAMPO_FECHA_FINALIZACION) = m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Value
                Else
                    dRow(CAMPO_FECHA_FINALIZACION) = DBNull.Value
                End If

                'Titulo
                If m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text <> "" Then
                    dRow(CAMPO_TITULO) = m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text
                Else
                    dRow(CAMPO_TITULO) = DBNull.Value
                End If

                'Aparejador corresponsable
                dRow(CAMPO_APAREJADOR) = m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text

                'Constructor corresponsable
                dRow(CAMPO_CONSTRUCTOR) = m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text

                'Arquitecto corresponsable
                dRow(CAMPO_ARQUITECTO) = m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text

                'Propietario
                dRow(CAMPO_PROPIETARIO) = m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text

                'CoordinadorSS
                dRow(CAMPO_COORDINADOR_SS) = m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text

                'Impresion
                dRow(CAMPO_IMPRESION) = IIf(m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = True, 1, 0)

                'Modificamos el valor en la BD
                m_oTablesManagerData.SaveTable("DBCentral")

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            dRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Read-only mode for users without edit rights on the expediente's delegation: after
    ''' ModoConsulta, edit, delete and adding new records are turned off, and printing stays on only
    ''' when the expediente's first two characters match the delegation code, e.g. code "03" and an
    ''' archive code starting with "03".
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            ModoConsulta()

            'XP-menú contextual
            CType(m_frmMeFormLibroDeOrdenes. _
                WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(EDITAR_INDEX).Enabled = False
            CType(m_frmMeFormLibroDeOrdenes. _
                WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(ELIMINAR_INDEX).Enabled = False

            ' Substring(0, 2) needs CodigoArchivoExpediente to have at least two characters.
            If m_frmMeFormLibroDeOrdenes.CodigoArchivoExpediente.Substring(0, 2) = m_sDelegacionCodigo Then
                CType(m_frmMeFormLibroDeOrdenes. _
                    WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(IMPRIMIR_INDEX).Enabled = True
            Else
                CType(m_frmMeFormLibroDeOrdenes. _
                    WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(IMPRIMIR_INDEX).Enabled = False
            End If

            'Navigation bar
            m_frmMeFormLibroDeOrdenes.RecordNavigationControlLOrdenes.AllowAddNew = False


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Resets every control. The expedition picker gets the current date but stays unchecked, so a
    ''' new order starts with today's date when the box is checked and GuardarCambios saves it.
    ''' </summary>
    Private Sub LimpiarControles()
        Try
            'Limpio los controles
            m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value = Now
            m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Checked = False

            m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = False


            m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Checked = False


            m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Checked = False

            m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text = ""


            m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text = ""

            'marcar no impreso
            m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = False

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Starts a new order: clears the controls, fetches a number and id from the server, switches
    ''' to edit mode and fills the default names and title. m_bNuevaOrden must be True before
    ''' Guardar so that it inserts.
    ''' </summary>
    Private Sub NuevaOrden()

        Try
            LimpiarControles()

            'Número de Órden en el Año
            NuevoNumeroOrdenAnual()

            'Pasamos a modo edición
            ModoEdicion()

            'Indicamos que es una nueva Órden
            m_bNuevaOrden = True

            'añadimos los campos por defecto
            'Arquitecto -Propietario-
            AñadirCamposPorDefecto()


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Fills the architect box, the owner box and the title for a new order. Architects are the
    ''' colegiados rows with firma equal to 1, each shown by its society name when
    ''' NombreColegiadoEnSociedad is set, else by nombre; owners are all encargantes rows. Names are
    ''' joined with " - ", so architect rows A (no society) and B (society S) give "A - S".
    ''' </summary>
    Private Sub AñadirCamposPorDefecto()

        Dim sbProyectista As StringBuilder
        Dim sbPromotor As StringBuilder
        Dim iPrimerArquitecto As Integer

        Try

            If Not m_dTableNuevosColegiados Is Nothing Then
                If m_dTableNuevosColegiados.Rows.Count > 0 Then
                    sbProyectista = New StringBuilder(35)
                    For i As Integer = 0 To m_dTableNuevosColegiados.Rows.Count - 1

                        ' Rows whose firma is not 1 are skipped; iPrimerArquitecto counts only the
                        ' names appended, so a skipped first row does not cause a leading
                        ' separator.
                        If m_dTableNuevosColegiados.Rows(i)("firma") = 1 Then
                            If m_dTableNuevosColegiados.Rows(i)("NombreColegiadoEnSociedad") Is DBNull.Value Then
                                If iPrimerArquitecto > 0 Then
                                    sbProyectista.Append(" - " & m_dTableNuevosColegiados.Rows(i)("nombre"))
                                Else
                                    sbProyectista.Append(m_dTableNuevosColegiados.Rows(i)("nombre"))
                                End If
                            Else
                                If iPrimerArquitecto > 0 Then
                                    sbProyectista.Append(" - " & m_dTableNuevosColegiados.Rows(i)("NombreColegiadoEnSociedad"))
                                Else
                                    sbProyectista.Append(m_dTableNuevosColegiados.Rows(i)("NombreColegiadoEnSociedad"))
                                End If
                            End If
                            iPrimerArquitecto = iPrimerArquitecto + 1
                        End If
                    Next
                    ' When no row has firma 1 the box is set to an empty string.
                    m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = sbProyectista.ToString

                End If
            End If

            If Not m_dTableNuevosEncargantes Is Nothing Then
                If m_dTableNuevosEncargantes.Rows.Count > 0 Then
                    sbPromotor = New StringBuilder(35)
                    For i As Integer = 0 To m_dTableNuevosEncargantes.Rows.Count - 1
                        ' The separator goes before every name except the first, e.g. three owners
                        ' give "X - Y - Z".
                        If i > 0 Then
                            sbPromotor.Append(" - " & m_dTableNuevosEncargantes.Rows(i)("nombre"))
                        Else
                            sbPromotor.Append(m_dTableNuevosEncargantes.Rows(i)("nombre"))
                        End If
                    Next
                    m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = sbPromotor.ToString

                End If
            End If

            ' The title is set even when neither table has rows.
            m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text = sNuevoTitulo


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' True only when the number box is not empty; otherwise the function's default False is
    ''' returned, after a message is shown and the box gets focus.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Try
            With m_frmMeFormLibroDeOrdenes
                'Campo numero órden
                If .TextBoxNumero.Text <> "" Then
                    ComprobarCamposObligatorios = True
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCampoNumeroNoAsignado"))
                    .TextBoxNumero.Focus()
                End If
            End With
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Starts as True and becomes False, with a message, only when the picker's year differs from
    ''' the year stored in the current row, e.g. a stored date in one year and a picked date in the
    ''' next. With no table or no rows it returns True without comparing.
    ''' </summary>
    Private Function ComprobarCambioAnoEnFechaExpedicion() As Boolean
        Try
            ComprobarCambioAnoEnFechaExpedicion = True
            With m_frmMeFormLibroDeOrdenes
                'El año de la fecha de expedición no puede cambiar
                If Not m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES) Is Nothing Then
                    If m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows.Count > 0 Then
                        If .DateTimePickerFExpedicion.Value.Year = _
                            CDate(m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows(m_iRowIndiceActual - 1)(CAMPO_FECHA_EXPEDICION)).Year Then
                        Else
                            ComprobarCambioAnoEnFechaExpedicion = False
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCambioFechaExpedicionLibro"))
                        End If
                    End If
                End If
            End With
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Inserts a new order: checks the number, takes a new annual number, asks the server for
    ''' Orden, Orden_Activos and Codigo_Base, builds the row from the controls, adds it to dTable
    ''' and saves. The navigation range and m_iNumRows then grow to the new row count before
    ''' returning to view mode.
    ''' </summary>
    Private Sub GuardarNuevaOrden()
        Dim dRow As DataRow

        Dim alData As ArrayList
        Dim bIgnoreExcept As Boolean
        Dim id_expediente_padre As Integer
        Dim num_orden As Integer
        Dim numorden_activos As Integer
        Dim base_codigoDB As String
        Try

            ' Compruebo que haya Número asignado
            If ComprobarCamposObligatorios() Then

                'Metemos el siguiente Número de Órden
                NuevoNumeroAnual()

                'Obtengo los datos del número del libro de ordenes
                Dim oExpediente As New ComponentesDeServidor.RegistroDocumental.Expediente

                ' The values left in num_orden, numorden_activos and base_codigoDB by this call
                ' are copied into the new row below.
                oExpediente.GetDatosNuevoLibroOrdenes( _
                            m_frmMeFormLibroDeOrdenes.IdExpediente, _
                            id_expediente_padre, _
                            num_orden, _
                            numorden_activos, _
                            base_codigoDB)

                ' NewRow takes the table's schema but the row only joins the table when Rows.Add
                ' is called below, so a failure before that leaves the table unchanged.
                dRow = m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).NewRow
                dRow(CAMPO_NUM_ORD) = num_orden
                dRow(CAMPO_NUM_ORD_ACTIVOS) = numorden_activos
                dRow(CAMPO_CODIGO_BASE) = base_codigoDB
                ' The id reserved by NuevoNumeroOrdenAnual when the new order was started.
                dRow(CAMPO_ID_ORDEN) = m_iIdOrden

                dRow(CAMPO_ID_EXPEDIENTE) = m_frmMeFormLibroDeOrdenes.IdExpediente


                ' CInt fails on a non-numeric box; the error is logged and rethrown by the handler
                ' below.
                dRow(CAMPO_NUM_ORD_ANUAL) = CInt(m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text)


                ' Titulo
                If m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text <> "" Then
                    dRow(CAMPO_TITULO) = m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text
                Else
                    dRow(CAMPO_TITULO) = DBNull.Value
                End If

                ' Fecha expedición
                dRow(CAMPO_FECHA_EXPEDICION) = m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value

                'Fecha de inicio de obra
                If m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked Then
                    dRow(CAMPO_FECHA_INICIO_OBRA) = m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Value
                Else
                    dRow(CAMPO_FECHA_INICIO_OBRA) = DBNull.Value
                End If

                'Fecha de Licencia
                If m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Checked Then
                    dRow(CAMPO_FECHA_LICENCIA) = m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Value
                Else
                    dRow(CAMPO_FECHA_LICENCIA) = DBNull.Value
                End If

                'Fecha de Finalización
                If m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Checked Then
                    dRow(CAMPO_FECHA_FINALIZACION) = m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Value
                Else
                    dRow(CAMPO_FECHA_FINALIZACION) = DBNull.Value
                End If

                'Aparejador corresponsable
                dRow(CAMPO_APAREJADOR) = m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text

                'Constructor corresponsable
                dRow(CAMPO_CONSTRUCTOR) = m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text

                'Arquitecto corresponsable
                dRow(CAMPO_ARQUITECTO) = m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text

                'Propietario
                dRow(CAMPO_PROPIETARIO) = m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text

                'CoordinadorSS
                dRow(CAMPO_COORDINADOR_SS) = m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text

                'Impresion
                If m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked Then
                    dRow(CAMPO_IMPRESION) = 1
                Else
                    dRow(CAMPO_IMPRESION) = 0
                End If

                'Agregamos el registro a la tabla
                m_oTablesManagerData.dTable.Rows.Add(dRow)

                'Insertamos el Registro en la bbdd
                m_oTablesManagerData.SaveTable("DBCentral")

                'Cambiando el record máximo de la navigation bar
                m_frmMeFormLibroDeOrdenes.RecordNavigationControlLOrdenes.MaxRecord = _
                                            m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows.Count

                'Actualizando el número de rows al número del tamanyo de la tabla
                m_iNumRows = m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows.Count

                ' With exactly one row, the first insert on an empty book, that row is loaded into
                ' the controls; with more rows the controls keep what was just typed.
                If m_iNumRows = 1 Then
                    CargarRowLibroOrdenes(m_dSetLibroOrdenes.Tables(TABLA_LIBRO_ORDENES).Rows(m_iNumRows - 1))
                End If

                ModoConsulta()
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
    ''' Used when a new order starts: puts a new annual number in the box and reserves the order id
    ''' in m_iIdOrden.
    ''' </summary>
    Private Sub NuevoNumeroOrdenAnual()

        Dim oExpediente As ComponentesDeServidor.RegistroDocumental.Expediente

        Try

            oExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente

            'Obtengo el nuevo num_reg de la base de datos 
            m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text = oExpediente.ObtenerNumOrdAnualLOrdenes(Nothing)
            m_iIdOrden = oExpediente.ObtenerIdLibroDeOrdenes

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oExpediente = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same number request as NuevoNumeroOrdenAnual but leaves m_iIdOrden unchanged; used when
    ''' saving a new order and when marking an entry as printed.
    ''' </summary>
    Private Sub NuevoNumeroAnual()

        Dim oExpediente As ComponentesDeServidor.RegistroDocumental.Expediente

        Try

            oExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente

            'Obtengo el nuevo num_reg de la base de datos 
            m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text = oExpediente.ObtenerNumOrdAnualLOrdenes(Nothing)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oExpediente = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Shows the situación string given to the constructor.
    ''' </summary>
    Private Sub CargarSituacion()
        Try

            Me.m_frmMeFormLibroDeOrdenes.WinLabelSituacionDato.Text = m_sSituacion

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' View mode: all controls read-only, the printed check disabled, Save and Cancel off,
    ''' navigation on with adding allowed. With rows loaded, edit and print are enabled and delete
    ''' is enabled when m_iIdOrden is negative or TORNERA is False, otherwise it keeps its previous
    ''' state; with no rows all three are off.
    ''' </summary>
    Private Sub ModoConsulta()
        Try
            With m_frmMeFormLibroDeOrdenes
                .SuspendLayout()

                .ChangeDisplayMode(DisplayModes.View)

                With .checkBoxImpreso
                    .ChangeDisplayMode(DisplayModes.View)
                    .Enabled = False
                End With

                .ResumeLayout()


                If m_iNumRows > 0 Then

                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(EDITAR_INDEX).Enabled = True

                    'Se puede borrar si la orden es ficticia o no se usa la tabla de estudio
                    If (m_iIdOrden < 0) Or (SolteVan.ComponentesDeServidor.Constantes.TORNERA = False) Then

                        CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(ELIMINAR_INDEX).Enabled = True

                    End If

                    CType(m_frmMeFormLibroDeOrdenes.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(IMPRIMIR_INDEX).Enabled = True


                Else

                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(EDITAR_INDEX).Enabled = False
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(ELIMINAR_INDEX).Enabled = False
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(IMPRIMIR_INDEX).Enabled = False

                End If


                'IMPORTANTE: no hay libro de ordenes en Estudio
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    ' When TORNERA is True printing is turned off here whatever the row count.
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(IMPRIMIR_INDEX).Enabled = False
                End If

                .WinButtonGuardar.Enabled = False
                .WinButtonCancelar.Enabled = False

                .RecordNavigationControlLOrdenes.Enabled = True
                .RecordNavigationControlLOrdenes.AllowAddNew = True

            End With

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Edit mode: edit, print and delete entries off, all controls editable except the expediente
    ''' code, Save and Cancel on. Navigation is disabled so the user cannot move to another row with
    ''' unsaved changes; Save or Cancel end the mode through ModoConsulta.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            With m_frmMeFormLibroDeOrdenes
                .SuspendLayout()
                CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(EDITAR_INDEX).Enabled = False

                'IMPORTANTE: no hay libro de ordenes en Estudio
                CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(IMPRIMIR_INDEX).Enabled = False
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(IMPRIMIR_INDEX).Enabled = False
                End If

                CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(ELIMINAR_INDEX).Enabled = False
                .ChangeDisplayMode(DisplayModes.Edit)
                .TextboxCodigoExpediente.ChangeDisplayMode(DisplayModes.View)

                'IMPORTANTE: no hay libro de ordenes en Estudio
                If (SolteVan.ComponentesDeServidor.Constantes.TORNERA = False) Then
                    .checkBoxImpreso.Enabled = True
                End If


                ' Once an entry is marked as printed its expedition date is shown read-only, so
                ' the printed date is kept.
                If .checkBoxImpreso.Checked = True Then
                    .DateTimePickerFExpedicion.ChangeDisplayMode(DisplayModes.View)
                Else
                    .DateTimePickerFExpedicion.ChangeDisplayMode(DisplayModes.Edit)
                End If

                ' Disabling the control is what stops the navigation handler from replacing the
                ' edited row.
                .RecordNavigationControlLOrdenes.Enabled = False

                .ResumeLayout()
                .WinButtonGuardar.Enabled = True
                .WinButtonCancelar.Enabled = True
            End With

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' When TORNERA is False and the user has no edit rights on the delegation given by the
    ''' expediente's first two characters, the form is put in the delegation read-only mode;
    ''' otherwise nothing changes.
    ''' </summary>
    Private Sub PermisosDelegacion()
        Try
            If (SolteVan.ComponentesDeServidor.Constantes.TORNERA = False) Then
                If Not SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario. _
                  TienePermisosEdicionDelegacion(m_frmMeFormLibroDeOrdenes.CodigoArchivoExpediente.Substring(0, 2)) Then
                    Me.ControlesModoConsultaDelegacion()
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

#End Region

End Class
