' Manages the screen for the order books of one expediente. It loads the books and the people
' linked to the works from the server into a DataSet, then shows them in a grid and in bound
' controls. State changes go back to the server through the Expediente and Documento server
' classes. FormLibroDeOrdenes_Load is the central path: it picks a form mode, fills the combos,
' clears the controls and sets them for that mode, loads the works data and the grid, and then
' enables menu entries from the selected book's state. Every action that changes server data ends
' in Refrescar, which repeats that whole load, so callers that want to keep the user's row store
' its grid index first and select it again afterwards. The form mode in m_iEstadoForm and the
' DataSet m_dSetDatosLO are the state that every method reads.
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports System.Data.SqlClient
Imports Generic.Resources
Imports System.Text

Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes

Imports SolteVan.EvlaRex.InformesEImpresion
Imports Generic.ServiceComponents

Imports SolteVan.ComponentesDeServidor.Arquitectos


''' <summary>
''' Holds no controls of its own. Every read and write on screen goes through the
''' FormLibroDeOrdenesNuevo instance kept in m_frmMeFormLibroDeOrdenes, and the Friend methods are
''' the entry points that the rest of the assembly can call.
''' </summary>
Public Class FormLibroDeOrdenesNuevoCode

#Region "Eventos"


    ''' <summary>
    ''' Asks the handler to show a child form. Every RaiseEvent in this class passes True for
    ''' bTieneHijos. ImprimirPegatinas does not use this event; it calls the form's own OnFormShow.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)


#End Region

    ''' <summary>
    ''' Table key given to every AñadirLinea call in LeerContenidoImprimible, so all label lines are
    ''' filed under the same table name.
    ''' </summary>
    Private Const TABLA_LIBRO_ORDENES As String = "Libro_Ordenes"
    Private Const KEY_TEXT_TOKEN_NECESARIO As String = "TextErrorTokenNecesario"
    Private Const KEY_TAMANO_CERTIFICADO As String = "BitsCertificado"
    Private Const RUTA_TRANSFORMACIONES_FIRMA As String = "RutaTransformacionesFirma"

#Region "Variables de clase"

    ' Form
    Private m_frmMeFormLibroDeOrdenes As FormLibroDeOrdenesNuevo
    Private m_dTableNuevosColegiados As DataTable
    Private m_dTableNuevosEncargantes As DataTable
    Private m_sNuevoTitulo As String
    Private m_sSituacion As String

    ''' <summary>
    ''' Everything loaded for the expediente and document. The code reads LibrosOrdenes, DatosObra,
    ''' Promotores, DirectoresObra, Proyectistas and COLEGIADOS. Before saving, it rewrites
    ''' DatosObra, Promotores, DirectoresObra, DirectoresEjecucion, Constructores, CoordinadoresSS
    ''' and proyectistas and sends the whole set back. Each load replaces it with a new set from the
    ''' server, so values written into it and not yet saved are lost on any reload.
    ''' </summary>
    Private m_dSetDatosLO As DataSet

    ''' <summary>
    ''' Current screen mode. CambiarEstadoForm turns it into control display modes, and
    ''' WinButtonGuardar_Click uses it to choose between issuing a new book and updating the
    ''' selected one. Load sets Consulta or EditarNuevoDigital, MenuNuevo sets EditarNuevoDigital,
    ''' and MenuEditar sets one of the Existente modes.
    ''' </summary>
    Friend m_iEstadoForm As TiposEstadosForm
    ''' <summary>
    ''' In EditarExistenteDigitalIXMEVIO, CambiarEstadoForm changes only the four controls handled
    ''' after its Select, and saving in that mode only reloads.
    ''' </summary>
    Friend Enum TiposEstadosForm
        Consulta = 0
        EditarNuevoFisico = 1
        EditarExistenteFisico = 2
        EditarNuevoDigital = 3
        EditarExistenteDigital = 4
        EditarExistenteDigitalIXMEVIO = 5
    End Enum

    ''' <summary>
    ''' Rebuilt by LeerContenidoImprimible every time labels are printed, then handed to
    ''' FormConfiguracionImpresion. It is Nothing until the first print.
    ''' </summary>
    Private m_oContenidoImprimible As ContenidoImprimible = Nothing

    ''' <summary>
    ''' These flags mirror the server's aprobadoadministrativo and AprobadoTecnico values as last
    ''' read by ComprobarEstadoDocumento. ConfirmarRevAdm sets the first to True after a successful
    ''' confirmation, and AprobadoTecnico does nothing while the second is True.
    ''' </summary>
    Private m_bRevisadoAdministrativo As Boolean
    Private m_bAprobadoTecnico As Boolean

#End Region

#Region "Constructor y CargarDatos"

    ''' <summary>
    ''' The Try block follows the pattern used by almost every member here. A LogSavedException has
    ''' already been logged, so it is rethrown untouched. Any other exception is written to the
    ''' remote log once and replaced by a new LogSavedException, so callers further up do not log
    ''' the same error again.
    ''' </summary>
    Public Sub New(ByRef frmLibroDeOrdenes As FormLibroDeOrdenesNuevo, ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable, ByVal sTitulo As String, ByVal sSituacion As String)
        Try
            m_frmMeFormLibroDeOrdenes = frmLibroDeOrdenes

            m_sNuevoTitulo = sTitulo
            m_sSituacion = sSituacion


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Keeps only the form reference. Every other member reaches the form's controls, IdExpediente,
    ''' IdDocumento and CodigoExpediente through it.
    ''' </summary>
    Public Sub New(ByRef frmLibroDeOrdenes As FormLibroDeOrdenesNuevo)
        Try
            m_frmMeFormLibroDeOrdenes = frmLibroDeOrdenes

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Order matters. The combos are bound before LimpiarForm sets cmbFormato.SelectedValue, so
    ''' that value has a list to match. CambiarEstadoForm runs before CargarDatosGrid because the
    ''' grid step may call MenuNuevo, which switches to EditarNuevoDigital and applies the modes
    ''' again. ComprobarEstadoDocumento runs last because it reads the grid row that CargarDatosGrid
    ''' selects.
    ''' </summary>
    Friend Sub FormLibroDeOrdenes_Load()
        Try
            ' Ocultamos los botones
            m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Visible = False
            ' Save and Cancel stay hidden until an edit mode in CambiarEstadoForm shows them. No
            ' member of this class makes the licence or finishing date controls visible again.
            m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Visible = False
            m_frmMeFormLibroDeOrdenes.LabelFLicencia.Visible = False
            m_frmMeFormLibroDeOrdenes.DateTimePickerFLicencia.Visible = False
            m_frmMeFormLibroDeOrdenes.LabelFFinalizacion.Visible = False
            m_frmMeFormLibroDeOrdenes.DateTimePickerFFinalizacion.Visible = False
            m_frmMeFormLibroDeOrdenes.labelAdvertencia.ForeColor = Drawing.Color.Red

            ' Number, title and order number are read-only in every mode; only code fills them.
            m_frmMeFormLibroDeOrdenes.TextBoxNumero.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormLibroDeOrdenes.TextBoxTitulo.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormLibroDeOrdenes.txtNumOrden.ChangeDisplayMode(Gui.DisplayModes.View)

            ' A new DataSet is fetched for the expediente and document in the current language, so
            ' every Refrescar sees server-side changes. The empty DataSet created on the line
            ' before is replaced straight away by the server result.
            Dim oExpediente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
            m_dSetDatosLO = New DataSet
            m_dSetDatosLO = oExpediente.GetDatosLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, _
                                                             m_frmMeFormLibroDeOrdenes.IdDocumento, _
                                                             ResourcesPool.ActualLanguage)

            ' Seleccionamos el estado del formulario
            If Not m_dSetDatosLO Is Nothing AndAlso Not m_dSetDatosLO.Tables("LibrosOrdenes") Is Nothing AndAlso m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count > 0 Then
                ' Any existing book opens the screen read-only. With no books, a screen opened for
                ' the whole expediente (IdDocumento -1) also stays read-only. A screen opened for
                ' a document goes straight to creating a new digital book; for example,
                ' IdDocumento 42 with an empty LibrosOrdenes table gives EditarNuevoDigital.
                m_iEstadoForm = TiposEstadosForm.Consulta
            Else
                If m_frmMeFormLibroDeOrdenes.IdDocumento = -1 Then
                    m_iEstadoForm = TiposEstadosForm.Consulta
                Else
                    m_iEstadoForm = TiposEstadosForm.EditarNuevoDigital
                End If
            End If

            'Activamos el menu Borrador selección docunetal
            m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.Enabled = Not (m_frmMeFormLibroDeOrdenes.IdDocumento = -1)

            'Cargamos los combos
            CargarCombos()

            'LimpiarForm
            LimpiarForm()

            'Cambiar estdo del Formulario
            CambiarEstadoForm()

            'Cargamos los datos de la obra
            CargarDatosFijos()

            'Cargamos datos grid
            CargarDatosGrid()

            'El método sirve para ir comprobando el estado del documento  y dejar selecionado los botones de menú correspondientes en cada momento
            ComprobarEstadoDocumento()


            'Modificacion CSACE
            If EstadoDeUsuario.UsuarioConectado = "usuarioespecial" Then
                ' The CSAE buttons and text box are shown only for this one connected user name.
                ' For anyone else this method leaves their visibility as it was.
                m_frmMeFormLibroDeOrdenes.buttonSolicitarLOCSCAE.Visible = True
                m_frmMeFormLibroDeOrdenes.buttonTextoLOIxmevio.Visible = True
                m_frmMeFormLibroDeOrdenes.TextBoxDatosCSACE.Visible = True

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' A full reload. It fetches the data again, rebuilds the grid with its first row selected and
    ''' resets the mode, so callers that want to keep the user's row take its index before the
    ''' reload and select it again afterwards.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            FormLibroDeOrdenes_Load()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
    ''' <summary>
    ''' Rewrites only the title, location and book-count label, from the cached DataSet. The state
    ''' texts in the grid and the combo descriptions keep the language they were built in until the
    ''' next load.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            CargarDatosFijos()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Acciones sobre el Documento"

    ''' <summary>
    ''' On a screen opened for one document (IdDocumento not -1), that ID is returned whatever the
    ''' grid shows. On a screen opened for the whole expediente, the document comes from the
    ''' Documento cell of the selected row. The result is -1 when no row is selected or the cell is
    ''' empty, and every caller treats -1 as "no document".
    ''' </summary>
    Private Function GetIdDocumento() As Integer
        Try
            If m_frmMeFormLibroDeOrdenes.IdDocumento = -1 Then
                If Not m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows.Count <= 0 AndAlso _
                   Not m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Cells("Documento").Value Is Nothing AndAlso _
                   Not m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Cells("Documento").Value Is DBNull.Value Then
                    Return CInt(m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Cells("Documento").Value)
                Else
                    Return -1
                End If
            Else
                Return m_frmMeFormLibroDeOrdenes.IdDocumento
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Brings the menu entries and both approval flags in line with the server and with the
    ''' selected book's state. There are three fallback levels. With no document, almost every
    ''' action is turned off but the two print entries are left on. With a document but no matching
    ''' book row, or a book with an empty Estado, every action is turned off, approvals included.
    ''' Otherwise the Select Case decides per state.
    ''' </summary>
    Friend Sub ComprobarEstadoDocumento()
        Try
            Dim iIdDocumento As Integer = GetIdDocumento()

            If Not iIdDocumento = -1 Then
                Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()
                ' Computed before the menus change. It reads the grid's selected row, so on an
                ' expediente-wide screen it describes the same row that GetIdDocumento used.
                Dim bFormatoDigital As Boolean = Me.esFormatoDigital()
                m_frmMeFormLibroDeOrdenes.WinMenuIrADocumento.Enabled = True
                m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.Enabled = (True)
                m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.Enabled = (True)
                ' The server result must contain at least one row. Both flags are read from row 0,
                ' and they also show or hide the tick picture on each approval menu.
                Dim dt As DataTable = oDoc.CompruebaEstadosTramitacion(m_frmMeFormLibroDeOrdenes.IdExpediente, iIdDocumento)
                If CBool(dt.Rows(0)("aprobadoadministrativo")) Then
                    m_bRevisadoAdministrativo = True
                    m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.PictureVisible = (True)
                Else
                    m_bRevisadoAdministrativo = False
                    m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.PictureVisible = (False)
                End If
                If CBool(dt.Rows(0)("AprobadoTecnico")) Then
                    m_bAprobadoTecnico = True
                    m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.PictureVisible = (True)
                Else
                    m_bAprobadoTecnico = False
                    m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.PictureVisible = (False)
                End If


                ' Only the first book row for this document is used; further books on the same
                ' document do not affect the menus here.
                If m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento).Length > 0 Then
                    Dim oRowAuxLibro As DataRow = m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento)(0)
                    If Not oRowAuxLibro("Estado") Is DBNull.Value Then
                        ' Borrador and BorradorConfirmado allow only editing. Emitido allows
                        ' receiving and cancelling. Recepcionado allows only cancelling. Anulado
                        ' and any unknown value allow nothing. The print entries can open only in
                        ' Emitido and Recepcionado.
                        Select Case CInt(oRowAuxLibro("Estado"))
                            Case TiposEstadosLibroOrdenes.Borrador
                                m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (True)
                                m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)

                            Case TiposEstadosLibroOrdenes.BorradorConfirmado
                                m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (True)
                                m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)

                            Case TiposEstadosLibroOrdenes.Emitido
                                m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (True)
                                m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (True)
                                ' Marking as printed needs a physical book with Impresion = 0 or empty.
                                ' Labels are offered for any physical book in these states.
                                m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = CBool((oRowAuxLibro("Impresion") Is DBNull.Value OrElse CBool(oRowAuxLibro("Impresion") = 0)) And (Not bFormatoDigital))
                                m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = Not bFormatoDigital

                            Case TiposEstadosLibroOrdenes.Anulado
                                m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)

                            Case TiposEstadosLibroOrdenes.Recepcionado
                                m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (True)
                                m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = CBool((oRowAuxLibro("Impresion") Is DBNull.Value OrElse CBool(oRowAuxLibro("Impresion") = 0)) And (Not bFormatoDigital))
                                m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = Not bFormatoDigital


                            Case Else
                                m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                                m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)

                        End Select


                    Else
                        ' The book row exists but has no Estado. The approval menus are disabled
                        ' as well, so nothing can be approved or changed until the state is known.
                        m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.Enabled = False
                        m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.PictureVisible = False
                        m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.Enabled = False
                        m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.PictureVisible = False
                        m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (False)
                        m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (False)
                        m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (False)
                        m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                        m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)

                    End If


                Else
                    ' The document resolves but has no book in LibrosOrdenes, so every action is
                    ' disabled; the approval flags read above still keep their values.
                    m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.Enabled = False
                    m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.PictureVisible = False
                    m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.Enabled = False
                    m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.PictureVisible = False
                    m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)

                End If


            Else
                ' Reached when no document can be resolved, for example on an expediente-wide
                ' screen with no selected row. The revision flag is cleared, but
                ' m_bAprobadoTecnico keeps its last value, and the print entries are left enabled.
                m_bRevisadoAdministrativo = False
                m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.Enabled = False
                m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.PictureVisible = False
                m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.Enabled = False
                m_frmMeFormLibroDeOrdenes.WinMenuAprobadoTecnico.PictureVisible = False
                m_frmMeFormLibroDeOrdenes.WinMenuEditar.Enabled = (False)
                m_frmMeFormLibroDeOrdenes.WinMenuRecepcionar.Enabled = (False)
                m_frmMeFormLibroDeOrdenes.WinMenuAnular.Enabled = (False)
                m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (True)
                m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (True)
                m_frmMeFormLibroDeOrdenes.WinMenuIrADocumento.Enabled = (False)

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Acciones sobre formulario"

    ''' <summary>
    ''' Builds a display table from LibrosOrdenes with the newest expedition date first. For
    ''' example, books issued in March and May appear as May, then March, and row 0 (the May book)
    ''' is selected at the end, so GetIdDocumento and esFormatoDigital see that book. Documento
    ''' keeps Id_Documento so that other methods can resolve the document from the grid.
    ''' </summary>
    Private Sub CargarDatosGrid()
        Try
            Dim oRowLibro As DataRow
            Dim oRowElemento As DataRow
            Dim oDataTableLibro As New DataTable()
            oDataTableLibro.Columns.Add("Libro")
            oDataTableLibro.Columns.Add("Documento")
            oDataTableLibro.Columns.Add("Formato", Type.GetType("System.String"))
            oDataTableLibro.Columns.Add("Expedición")
            oDataTableLibro.Columns.Add("Estado", Type.GetType("System.String"))
            Dim sQuery As String
            ' An empty filter string makes Select return every row. A fixed document limits the
            ' grid to that document's books.
            If m_frmMeFormLibroDeOrdenes.IdDocumento = -1 Then
                sQuery = ""
            Else
                sQuery = "Id_Documento = " & m_frmMeFormLibroDeOrdenes.IdDocumento
            End If
            For Each oRowLibro In m_dSetDatosLO.Tables("LibrosOrdenes").Select(sQuery, "Fecha_Expedicion DESC")
                oRowElemento = oDataTableLibro.NewRow

                oRowElemento("Documento") = oRowLibro("Id_Documento")
                ' The Libro column shows OrdenLO when present and Id_Orden otherwise.
                ' GetIdOrdenSeleccionado and CargarDatosControles reverse this: they try OrdenLO
                ' first, then Id_Orden with a null OrdenLO.
                If oRowLibro("OrdenLO") Is DBNull.Value Then
                    oRowElemento("Libro") = oRowLibro("Id_Orden")
                Else
                    oRowElemento("Libro") = oRowLibro("OrdenLO")
                End If

                ' Any format other than Fisico is shown as Digital, and a missing format counts as
                ' Fisico. Formato is a string column, so later checks compare it with
                ' TiposFormatos.Fisico.ToString and TiposFormatos.Digital.ToString.
                If Not oRowLibro("Id_Tipo_Formato") Is DBNull.Value Then
                    If oRowLibro("Id_Tipo_Formato") = TiposFormatos.Fisico Then
                        oRowElemento("Formato") = TiposFormatos.Fisico
                    Else
                        oRowElemento("Formato") = TiposFormatos.Digital
                    End If
                Else
                    oRowElemento("Formato") = TiposFormatos.Fisico
                End If

                oRowElemento("Expedición") = oRowLibro("Fecha_Expedicion")


                ' Each known state maps to a localized text. A value that is present but unknown
                ' shows TextIndeterminado, and a null state leaves the cell empty.
                If Not oRowLibro("Estado") Is DBNull.Value Then
                    Select Case CInt(oRowLibro("Estado"))
                        Case TiposEstadosLibroOrdenes.Borrador
                            oRowElemento("Estado") = ResourcesPool.GetString("TextSolicitado")
                        Case TiposEstadosLibroOrdenes.BorradorConfirmado
                            oRowElemento("Estado") = ResourcesPool.GetString("TextSolicitudRevisado")
                        Case TiposEstadosLibroOrdenes.Emitido
                            oRowElemento("Estado") = ResourcesPool.GetString("TextEmitido")
                        Case TiposEstadosLibroOrdenes.Anulado
                            oRowElemento("Estado") = ResourcesPool.GetString("TextAnulado")
                        Case TiposEstadosLibroOrdenes.Recepcionado
                            oRowElemento("Estado") = ResourcesPool.GetString("TextRecepcionado")
                        Case Else
                            oRowElemento("Estado") = ResourcesPool.GetString("TextIndeterminado")
                    End Select
                Else
                    oRowElemento("Estado") = ""
                End If


                oDataTableLibro.Rows.Add(oRowElemento)
            Next

            ' ClearSelection followed by selecting row 0 leaves exactly one selected row, which
            ' the menu logic then reads. Deletion stays disabled until something else enables it.
            If Not oDataTableLibro Is Nothing AndAlso oDataTableLibro.Rows.Count > 0 Then
                m_frmMeFormLibroDeOrdenes.GridLibros.DataSource = oDataTableLibro
                m_frmMeFormLibroDeOrdenes.GridLibros.ClearSelection()
                m_frmMeFormLibroDeOrdenes.GridLibros.Enabled = True
                m_frmMeFormLibroDeOrdenes.WinMenuEliminar.Enabled = False
                m_frmMeFormLibroDeOrdenes.GridLibros.Rows(0).Selected = True
            Else
                'La llamada al llamarse desde detalle de documento
                ' el elimiar no hace falta ya que se hace la selección del libro desde el 
                ' commboBox y no desde el grid
                m_frmMeFormLibroDeOrdenes.GridLibros.DataSource = Nothing
                ' With no rows the grid is unbound. A screen opened for the whole expediente just
                ' shows nothing, while one opened for a document starts a new book through
                ' MenuNuevo, which overrides the mode chosen by Load.
                If m_frmMeFormLibroDeOrdenes.IdDocumento = -1 Then
                Else
                    MenuNuevo()
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Applies m_iEstadoForm to the controls. Every edit mode opens the people fields, the start
    ''' date and the format for editing, shows Save, Cancel and the warning label, and disables
    ''' Refrescar. Consulta reverses all of this and also clears the status combo and the expedition
    ''' tick. The Nuevo modes also disable the grid so the selection cannot change while a book is
    ''' being created; the Existente modes leave the grid as it was.
    ''' </summary>
    Private Sub CambiarEstadoForm()
        Try
            Select Case m_iEstadoForm
                Case TiposEstadosForm.Consulta
                    m_frmMeFormLibroDeOrdenes.cmbFormato.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.TextBoxAparejador.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.TextBoxConstructor.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.TextBoxProyectista.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.TextBoxPropietario.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.checkBoxImpreso.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.picIconoPdf.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.GridLibros.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.WinMenuEliminar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.CurrentEditionMode = Gui.EditionModes.None
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.SelectedValue = Nothing
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Checked = False
                    m_frmMeFormLibroDeOrdenes.labelAdvertencia.Visible = False

                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Visible = False
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Visible = False

                    m_frmMeFormLibroDeOrdenes.WinMenuRefrescar.Enabled = True

                Case TiposEstadosForm.EditarNuevoFisico

                    m_frmMeFormLibroDeOrdenes.cmbFormato.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxAparejador.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxConstructor.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxProyectista.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxPropietario.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    ' The request reason gets EditionModes.None once the expediente has any book,
                    ' and NotMandatory for the very first one. EditarNuevoDigital repeats the same
                    ' rule.
                    If m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count > 0 Then
                        m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.CurrentEditionMode = Gui.EditionModes.None
                    Else
                        m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.CurrentEditionMode = Gui.EditionModes.NotMandatory
                    End If
                    m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.checkBoxImpreso.ChangeDisplayMode(Gui.DisplayModes.View)

                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.picIconoPdf.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.GridLibros.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuEliminar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)

                    ' A new physical book preselects status value 0, while the new digital branch
                    ' below sets the status to Nothing instead.
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.SelectedValue = 0

                    m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.CurrentEditionMode = Gui.EditionModes.None

                    m_frmMeFormLibroDeOrdenes.labelAdvertencia.Visible = True
                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Visible = True
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Visible = True

                    m_frmMeFormLibroDeOrdenes.WinMenuRefrescar.Enabled = False

                Case TiposEstadosForm.EditarExistenteFisico

                    m_frmMeFormLibroDeOrdenes.cmbFormato.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxAparejador.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxConstructor.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxPropietario.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxProyectista.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.checkBoxImpreso.ChangeDisplayMode(Gui.DisplayModes.View)

                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.picIconoPdf.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuEliminar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.CurrentEditionMode = Gui.EditionModes.NotMandatory

                    m_frmMeFormLibroDeOrdenes.labelAdvertencia.Visible = True
                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Visible = True
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Visible = True

                    m_frmMeFormLibroDeOrdenes.WinMenuRefrescar.Enabled = False

                Case TiposEstadosForm.EditarNuevoDigital

                    m_frmMeFormLibroDeOrdenes.cmbFormato.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxAparejador.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxConstructor.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxPropietario.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxProyectista.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    If m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count > 0 Then
                        m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.CurrentEditionMode = Gui.EditionModes.None
                    Else
                        m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.CurrentEditionMode = Gui.EditionModes.NotMandatory
                    End If
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.checkBoxImpreso.ChangeDisplayMode(Gui.DisplayModes.View)

                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.picIconoPdf.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.GridLibros.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuEliminar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)

                    m_frmMeFormLibroDeOrdenes.cmbEstatus.SelectedValue = Nothing
                    m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.CurrentEditionMode = Gui.EditionModes.None
                    m_frmMeFormLibroDeOrdenes.labelAdvertencia.Visible = True
                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Visible = True
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Visible = True

                    m_frmMeFormLibroDeOrdenes.WinMenuRefrescar.Enabled = False

                Case TiposEstadosForm.EditarExistenteDigital

                    m_frmMeFormLibroDeOrdenes.cmbFormato.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    ' This is the only mode in which the expedition date is editable.
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxAparejador.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxConstructor.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxPropietario.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxProyectista.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    ' Here the reason's mode depends on whether any book has a state numerically
                    ' below Borrador, not only on whether books exist. The filter puts the enum's
                    ' numeric value into the expression text.
                    If m_dSetDatosLO.Tables("LibrosOrdenes").Select("Estado < " & TiposEstadosLibroOrdenes.Borrador).Length > 0 Then
                        m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.CurrentEditionMode = Gui.EditionModes.None
                    Else
                        m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.CurrentEditionMode = Gui.EditionModes.NotMandatory
                    End If
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.checkBoxImpreso.ChangeDisplayMode(Gui.DisplayModes.View)

                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Enabled = (True)
                    m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.picIconoPdf.Visible = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuEliminar.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
                    m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_frmMeFormLibroDeOrdenes.cmbEstatus.CurrentEditionMode = Gui.EditionModes.NotMandatory
                    m_frmMeFormLibroDeOrdenes.labelAdvertencia.Visible = True
                    m_frmMeFormLibroDeOrdenes.WinButtonGuardar.Visible = True
                    m_frmMeFormLibroDeOrdenes.WinButtonCancelar.Visible = True

                    m_frmMeFormLibroDeOrdenes.WinMenuRefrescar.Enabled = False

                ' No control changes in this mode, so the form keeps the previous mode's settings,
                ' apart from the four controls set after the Select.
                Case TiposEstadosForm.EditarExistenteDigitalIXMEVIO


            End Select

            ' Runs for every mode, so the cancellation reason, reception date, status and printed
            ' flag are always read-only. Those values change only through the menu actions that
            ' call the server.
            m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormLibroDeOrdenes.cmbEstatus.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormLibroDeOrdenes.checkBoxImpreso.ChangeDisplayMode(Gui.DisplayModes.View)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '********************************************************************************
    '********************************************************************************

    Private Sub LimpiarForm()
        ' Resets every data control to empty and hides the two date pickers and the PDF link. It
        ' does not touch modes or the grid, so Load follows it with CambiarEstadoForm and
        ' CargarDatosGrid.
        Try

            'Datos del libro
            m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue = 0
            m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Checked = False
            m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Visible = False
            m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = False
            m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Visible = False

            'Datos de la Licencia en el libro de orden
            m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text = ""

            m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.Text = ""
            m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text = ""
            m_frmMeFormLibroDeOrdenes.txtNumOrden.Text = ""

            'Datos Finales Libro de Ordenes
            m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.Checked = False
            m_frmMeFormLibroDeOrdenes.picIconoPdf.Visible = False
            m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Visible = False
            m_frmMeFormLibroDeOrdenes.cmbEstatus.SelectedValue = Nothing
            m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = False
            m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.Text = ""

            m_frmMeFormLibroDeOrdenes.WinMenuImprimirPegatinas.Enabled = (False)
            m_frmMeFormLibroDeOrdenes.WinMenuMarcarImpreso.Enabled = (False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '********************************************************************************
    '********************************************************************************

    Private Sub RellenarFormParaNuevo()
        ' Prepares the controls for a new book. On a screen opened for a document, the owner,
        ' architect and project-author fields start from the stored Promotores, DirectoresObra and
        ' Proyectistas tables, and the others start empty. On an expediente-wide screen, the
        ' newest existing book is copied; if there are no books, everything is emptied and
        ' AñadirCamposPorDefecto fills the defaults.
        Try
            If Not m_frmMeFormLibroDeOrdenes.IdDocumento = -1 Then
                'Datos del libro
                m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue = 0
                ' A new book always gets the current time as its expedition date, and the start
                ' date picker is shown unticked.
                m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value = Now
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = False
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Visible = True

                'Limpiamos los textBox
                m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text = ""
                m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text = ""
                m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text = ""
                m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.Text = ""

                'Rellenamos los datos de los promotores, directore obra y directore ejecucion según lo que haya guardado
                Dim oRows As DataRow
                Dim sPromotores As String = ""
                Dim sDirectoresObra As String = ""
                Dim sDirectoresEjecucion As String = ""
                Dim bPrimero As Boolean

                If Not m_dSetDatosLO.Tables("Promotores") Is Nothing AndAlso m_dSetDatosLO.Tables("Promotores").Rows.Count > 0 Then
                    bPrimero = True
                    ' Names are joined with " | ", the separator that RecuperarDatosForm splits
                    ' on. For example, promoters A, B and C become "A | B | C" and are saved back
                    ' as three rows named A, B and C.
                    For Each oRows In m_dSetDatosLO.Tables("Promotores").Rows
                        If bPrimero Then
                            sPromotores = oRows("Nombre")
                            bPrimero = False
                        Else
                            sPromotores &= " | " & oRows("Nombre")
                        End If
                    Next
                End If

                If Not m_dSetDatosLO.Tables("DirectoresObra") Is Nothing AndAlso m_dSetDatosLO.Tables("DirectoresObra").Rows.Count > 0 Then
                    bPrimero = True
                    For Each oRows In m_dSetDatosLO.Tables("DirectoresObra").Rows
                        If bPrimero Then
                            sDirectoresObra = oRows("Nombre")
                            bPrimero = False
                        Else
                            sDirectoresObra &= " | " & oRows("Nombre")
                        End If
                    Next
                End If

                If Not m_dSetDatosLO.Tables("Proyectistas") Is Nothing AndAlso m_dSetDatosLO.Tables("Proyectistas").Rows.Count > 0 Then
                    bPrimero = True
                    For Each oRows In m_dSetDatosLO.Tables("Proyectistas").Rows
                        If bPrimero Then
                            sDirectoresEjecucion = oRows("Nombre")
                            bPrimero = False
                        Else
                            sDirectoresEjecucion &= " | " & oRows("Nombre")
                        End If
                    Next
                End If

                m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = sPromotores
                m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = sDirectoresObra
                m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text = sDirectoresEjecucion
            Else


                If Not m_dSetDatosLO Is Nothing AndAlso Not m_dSetDatosLO.Tables("LibrosOrdenes") Is Nothing AndAlso m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count > 0 Then
                    ' Select with an empty filter and Fecha_Expedicion DESC puts the newest book
                    ' first, so its people, reason and start date carry over into the new one.
                    Dim oRowAux As DataRow = m_dSetDatosLO.Tables("LibrosOrdenes").Select("", "Fecha_Expedicion DESC")(0)

                    'Datos del libro
                    m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue = 0
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value = Now
                    If Not oRowAux("Fecha_Inicio_Obra") Is DBNull.Value Then
                        m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Visible = True
                        m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = True
                        m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Value = CDate(oRowAux("Fecha_Inicio_Obra"))
                    Else
                        m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Visible = True
                        m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = False
                    End If

                    'Datos de la Licencia en el libro de orden
                    m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text = IIf(oRowAux("Aparejador") Is DBNull.Value, "", oRowAux("Aparejador"))
                    m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = IIf(oRowAux("Arquitecto") Is DBNull.Value, "", oRowAux("Arquitecto"))
                    m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text = IIf(oRowAux("Constructor") Is DBNull.Value, "", oRowAux("Constructor"))
                    m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text = IIf(oRowAux("Coordinador_SS") Is DBNull.Value, "", oRowAux("Coordinador_SS"))
                    m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = IIf(oRowAux("Propietario") Is DBNull.Value, "", oRowAux("Propietario"))
                    m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text = IIf(oRowAux("Proyectista") Is DBNull.Value, "", oRowAux("Proyectista"))

                    m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.Text = IIf(oRowAux("Motivo_Solicitud") Is DBNull.Value, "", oRowAux("Motivo_Solicitud"))
                Else
                    'Datos del libro
                    m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue = 0
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value = Now
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = False
                    m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Visible = True

                    'Datos de la Licencia en el libro de orden
                    m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text = ""
                    m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = ""
                    m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text = ""
                    m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text = ""
                    m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = ""
                    m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text = ""

                    m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.Text = ""

                    m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.Checked = False

                    'Rellenamos los datos de los promotores, directores de obra y proyectistas según lo que haya guardado
                    AñadirCamposPorDefecto()
                End If

            End If

            'Datos Finales Libro de Ordenes
            m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.Checked = False
            m_frmMeFormLibroDeOrdenes.cmbEstatus.SelectedValue = Nothing
            m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = False


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '********************************************************************************
    '********************************************************************************

    Private Sub CargarDatosFijos()
        Try
            ' DatosObra must contain a row; its Descripcion and Emplazamiento fill the title and
            ' location. The count label uses a singular text for one book and, otherwise, the
            ' number followed by a plural text; for example, 3 books give "3" followed by
            ' TextLibrosGenerados.
            m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text = m_dSetDatosLO.Tables("DatosObra").Rows(0)("Descripcion")
            m_frmMeFormLibroDeOrdenes.WinLabelSituacionDato.Text = m_dSetDatosLO.Tables("DatosObra").Rows(0)("Emplazamiento")
            If Not m_dSetDatosLO Is Nothing AndAlso Not m_dSetDatosLO.Tables("LibrosOrdenes") Is Nothing AndAlso m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count > 0 Then
                If m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count = 1 Then
                    m_frmMeFormLibroDeOrdenes.LabelNumeroLibrosGenerados.Text = ResourcesPool.GetString("TextUnLibroGenerado")
                Else
                    m_frmMeFormLibroDeOrdenes.LabelNumeroLibrosGenerados.Text = m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count & ResourcesPool.GetString("TextLibrosGenerados")
                End If
            Else
                m_frmMeFormLibroDeOrdenes.LabelNumeroLibrosGenerados.Text = ResourcesPool.GetString("TextNingunLibroGenerado")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '********************************************************************************
    '********************************************************************************

    Private Sub CargarCombos()
        Try
            Dim oDataTableCombos As New DataTable("Tabla")
            ' Format rows use the TiposFormatos values as both Id and description, plus a third
            ' entry with Id 3 labelled Digital_CSAE. A value of 0 matches no row, and
            ' ComprobarCamposObligatorios treats it as no format chosen.
            oDataTableCombos.Columns.Add("Id", Type.GetType("System.Int16"))
            oDataTableCombos.Columns.Add("Descripcion", Type.GetType("System.String"))

            'Formatos del Libro de Ordenes
            Dim oRow As DataRow
            oRow = oDataTableCombos.NewRow
            oRow("Id") = TiposFormatos.Fisico
            oRow("Descripcion") = TiposFormatos.Fisico
            oDataTableCombos.Rows.Add(oRow)
            oRow = oDataTableCombos.NewRow
            oRow("Id") = TiposFormatos.Digital
            oRow("Descripcion") = TiposFormatos.Digital
            oDataTableCombos.Rows.Add(oRow)
            oRow = oDataTableCombos.NewRow
            oRow("Id") = 3
            oRow("Descripcion") = "Digital_CSAE"
            oDataTableCombos.Rows.Add(oRow)


            m_frmMeFormLibroDeOrdenes.cmbFormato.DataSource = oDataTableCombos
            m_frmMeFormLibroDeOrdenes.cmbFormato.ValueMember = "Id"
            m_frmMeFormLibroDeOrdenes.cmbFormato.DisplayMember = "Descripcion"

            'Estados del Libro de Ordenes
            oDataTableCombos.Rows.Clear()
            ' The status rows use the TiposEstadosLibroOrdenes values as Id. That lets
            ' cmbEstatus.SelectedValue be set directly from a stored Estado in
            ' CargarDatosControles and be passed back as the new state in ModificarDatosLibro.
            oRow = oDataTableCombos.NewRow
            oRow("Id") = TiposEstadosLibroOrdenes.Borrador
            oRow("Descripcion") = ResourcesPool.GetString("TextSolicitado")
            oDataTableCombos.Rows.Add(oRow)
            oRow = oDataTableCombos.NewRow
            oRow("Id") = TiposEstadosLibroOrdenes.BorradorConfirmado
            oRow("Descripcion") = ResourcesPool.GetString("TextSolicitudRevisado")
            oDataTableCombos.Rows.Add(oRow)
            oRow = oDataTableCombos.NewRow
            oRow("Id") = TiposEstadosLibroOrdenes.Emitido
            oRow("Descripcion") = ResourcesPool.GetString("TextEmitido")
            oDataTableCombos.Rows.Add(oRow)
            oRow = oDataTableCombos.NewRow
            oRow("Id") = TiposEstadosLibroOrdenes.Anulado
            oRow("Descripcion") = ResourcesPool.GetString("TextAnulado")
            oDataTableCombos.Rows.Add(oRow)
            oRow = oDataTableCombos.NewRow
            oRow("Id") = TiposEstadosLibroOrdenes.Recepcionado
            oRow("Descripcion") = ResourcesPool.GetString("TextRecepcionado")
            oDataTableCombos.Rows.Add(oRow)

            m_frmMeFormLibroDeOrdenes.cmbEstatus.DataSource = oDataTableCombos
            m_frmMeFormLibroDeOrdenes.cmbEstatus.ValueMember = "Id"
            m_frmMeFormLibroDeOrdenes.cmbEstatus.DisplayMember = "Descripcion"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '********************************************************************************
    '********************************************************************************

    Private Sub CargarDatosControles()
        ' Shows the book in the selected grid row in the controls. It needs a selected row, and
        ' the lookups must find a book: indexing (0) on an empty result throws, and the handler
        ' turns that into a LogSavedException.
        Try

            Dim iNumOrden As Integer
            Dim iDocumento As Integer
            Dim oRowAuxLibro As DataRow
            ' A Documento cell with a value means the Libro cell holds OrdenLO, or Id_Orden
            ' for a book without OrdenLO, and the book is found by order number plus
            ' document. Otherwise the Libro cell is used as Id_Orden.
            If Not m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Cells("Documento").Value Is DBNull.Value Then
                iNumOrden = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Cells("Libro").Value
                iDocumento = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Cells("documento").Value
                Dim oRows() As DataRow = m_dSetDatosLO.Tables("LibrosOrdenes").Select("OrdenLO = " & iNumOrden & " And id_documento=" & iDocumento)
                ' The fallback covers books without an OrdenLO, whose Libro cell holds Id_Orden.
                ' For example, cell 12 with no OrdenLO 12 on this document resolves to the row
                ' with Id_Orden 12 and a null OrdenLO.
                If oRows.Length = 0 Then oRows = m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iNumOrden & " And OrdenLO Is Null")
                oRowAuxLibro = oRows(0)

            Else
                Dim iIdOrden As Integer
                iIdOrden = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Cells("Libro").Value
                oRowAuxLibro = m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iIdOrden)(0)

            End If

            'Numero de la orden (ID_Orden, no el nos de libro)
            m_frmMeFormLibroDeOrdenes.txtNumOrden.Text = iNumOrden

            'Número del libro
            m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text = oRowAuxLibro("Num_Ord_Anual")

            'Datos del libro
            m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue = IIf(oRowAuxLibro("Id_Tipo_Formato") Is DBNull.Value, TiposFormatos.Fisico, oRowAuxLibro("Id_Tipo_Formato"))

            ' A missing expedition date hides its picker; otherwise the picker is shown with the
            ' stored date. The start date works the same way but also ticks its picker, which
            ' RecuperarDatosForm and the label printing both check.
            If oRowAuxLibro("Fecha_Expedicion") Is DBNull.Value Then
                m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Checked = False
                m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Visible = False
            Else
                m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Visible = True
                m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value = oRowAuxLibro("Fecha_Expedicion")
            End If
            If oRowAuxLibro("Fecha_Inicio_Obra") Is DBNull.Value Then
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = False
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Visible = False
            Else
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Visible = True
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked = True
                m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Value = oRowAuxLibro("Fecha_Inicio_Obra")
            End If

            'Datos de la Licencia en el libro de orden
            m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text = oRowAuxLibro("Aparejador")
            ' Aparejador, Arquitecto, Constructor and Propietario are assigned without a DBNull
            ' check, so the selected book must have values in these columns. Coordinador_SS and
            ' Motivo_Solicitud fall back to empty text.
            m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = oRowAuxLibro("Arquitecto")
            m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text = oRowAuxLibro("Constructor")
            m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text = IIf(oRowAuxLibro("Coordinador_SS") Is DBNull.Value, "", oRowAuxLibro("Coordinador_SS"))
            m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = oRowAuxLibro("Propietario")
            ' Proyectista is written only for a book whose format is set and is not
            ' TiposFormatosLO.Digital. Otherwise the field keeps whatever text it already had.
            If (Not oRowAuxLibro("Id_Tipo_Formato") Is DBNull.Value) AndAlso _
                Not oRowAuxLibro("Id_Tipo_Formato") = TiposFormatosLO.Digital Then
                m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text = IIf(oRowAuxLibro("Proyectista") Is DBNull.Value, "", oRowAuxLibro("Proyectista"))
            End If


            m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.Text = IIf(oRowAuxLibro("Motivo_Solicitud") Is DBNull.Value, "", oRowAuxLibro("Motivo_Solicitud"))


            ' The PDF link appears only for a Digital book with a stored file. The label reads
            ' LibroOrdenes_ plus Codigo plus .pdf (for example, Codigo ABC gives
            ' LibroOrdenes_ABC.pdf), and Tag carries Id_Archivo for
            ' LabelEnlaceArchivo_LinkClicked.
            If Not oRowAuxLibro("Id_Tipo_Formato") Is DBNull.Value AndAlso oRowAuxLibro("Id_Tipo_Formato") = TiposFormatos.Digital AndAlso Not oRowAuxLibro("Id_Archivo") Is DBNull.Value Then
                m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Text = "LibroOrdenes_" & oRowAuxLibro("Codigo") & ".pdf"
                m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Tag = oRowAuxLibro("Id_Archivo")
                m_frmMeFormLibroDeOrdenes.picIconoPdf.Visible = (True)
                m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Visible = (True)

            Else
                m_frmMeFormLibroDeOrdenes.picIconoPdf.Visible = (False)
                m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Visible = (False)
            End If

            If oRowAuxLibro("Fecha_Recepcion_TORTAFEN") Is DBNull.Value Then
                m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.Checked = False
            Else
                m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.Checked = True
                m_frmMeFormLibroDeOrdenes.DateTimePickerFRecepcion.Value = oRowAuxLibro("Fecha_Recepcion_TORTAFEN")
            End If


            'datos finales libro de ordenes
            m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.Text = ""
            ' The cancellation reason is cleared first and filled only for an Anulado book, so it
            ' never shows the reason of a previously selected book.
            If oRowAuxLibro("Estado") Is DBNull.Value Then
                m_frmMeFormLibroDeOrdenes.cmbEstatus.SelectedValue = Nothing
            Else
                m_frmMeFormLibroDeOrdenes.cmbEstatus.SelectedValue = oRowAuxLibro("Estado")
                If oRowAuxLibro("Estado") = TiposEstadosLibroOrdenes.Anulado Then
                    m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.Text = oRowAuxLibro("Motivo_Anulacion")
                End If
            End If


            ' Impresion 1 ticks the box; null or any other value leaves it clear.
            If oRowAuxLibro("Impresion") Is DBNull.Value Then
                m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = False
            Else
                m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = oRowAuxLibro("Impresion") = 1
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '********************************************************************************
    '********************************************************************************

    Private Sub AñadirCamposPorDefecto()
        ' Fills the architect, project-author and owner fields from DirectoresObra, Proyectistas
        ' and Promotores, joined with " | ". A missing or empty table clears its field instead.
        Try
            ' -------------------------------
            'Arquitecto / Director Obra
            ' -------------------------------
            If Not m_dSetDatosLO.Tables("DirectoresObra") Is Nothing AndAlso m_dSetDatosLO.Tables("DirectoresObra").Rows.Count > 0 Then
                Dim oRowAux As DataRow
                Dim sbStrNombres As StringBuilder
                sbStrNombres = New StringBuilder
                For Each oRowAux In m_dSetDatosLO.Tables("DirectoresObra").Rows
                    ' The first row is recognised by comparing it with Rows(0), so it is appended
                    ' without a separator. For example, rows X and Y give "X | Y".
                    If oRowAux.Equals(m_dSetDatosLO.Tables("DirectoresObra").Rows(0)) Then
                        sbStrNombres.Append(oRowAux("Nombre"))
                    Else
                        sbStrNombres.Append(" | " & oRowAux("Nombre"))
                    End If
                Next
                m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = sbStrNombres.ToString
            Else
                m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = ""
            End If

            ' -------------------------------
            'Proyectista
            ' -------------------------------
            If Not m_dSetDatosLO.Tables("Proyectistas") Is Nothing AndAlso m_dSetDatosLO.Tables("Proyectistas").Rows.Count > 0 Then
                Dim oRowAux As DataRow
                Dim sbStrNombres As StringBuilder
                sbStrNombres = New StringBuilder
                For Each oRowAux In m_dSetDatosLO.Tables("Proyectistas").Rows
                    If oRowAux.Equals(m_dSetDatosLO.Tables("Proyectistas").Rows(0)) Then
                        sbStrNombres.Append(oRowAux("Nombre"))
                    Else
                        sbStrNombres.Append(" | " & oRowAux("Nombre"))
                    End If
                Next
                m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text = sbStrNombres.ToString
            Else
                m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text = ""
            End If

            ' -------------------------------
            'Propietario
            ' -------------------------------
            If Not m_dSetDatosLO.Tables("Promotores") Is Nothing AndAlso m_dSetDatosLO.Tables("Promotores").Rows.Count > 0 Then
                Dim oRowAux As DataRow
                Dim sbStrNombres As StringBuilder
                sbStrNombres = New StringBuilder
                For Each oRowAux In m_dSetDatosLO.Tables("Promotores").Rows
                    If oRowAux.Equals(m_dSetDatosLO.Tables("Promotores").Rows(0)) Then
                        sbStrNombres.Append(oRowAux("Nombre"))
                    Else
                        sbStrNombres.Append(" | " & oRowAux("Nombre"))
                    End If
                Next
                m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = sbStrNombres.ToString
            Else
                m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = ""
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '********************************************************************************
    '********************************************************************************

    Private Function ComprobarCamposObligatorios() As Boolean
        ' Checks in a fixed order: a format is chosen (SelectedValue not 0), then
        ' TextBoxArquitecto, TextBoxAparejador, TextBoxPropietario and TextBoxConstructor. The
        ' first empty one shows its message, gets the focus and makes the function return False,
        ' so only one error appears per attempt. The safety coordinator and project author are
        ' optional.
        Dim iEstado As TiposEstadosLibroOrdenes
        Try
            If m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue = 0 Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirFormato"))
                m_frmMeFormLibroDeOrdenes.cmbFormato.Focus()
                Return False
            End If
            If m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text = "" Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirDirectorObra"))
                m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Focus()
                Return False
            End If
            If m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text = "" Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirDirectorEjecucion"))
                m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Focus()
                Return False
            End If
            If m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text = "" Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirPromotor"))
                m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Focus()
                Return False
            End If
            If m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text = "" Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirConstructor"))
                m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Focus()
                Return False
            End If

            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    '********************************************************************************
    '********************************************************************************

    Private Sub RecuperarDatosForm()
        'Datos de la obra
        Try

            'Datos del libro
            m_dSetDatosLO.Tables("DatosObra").Rows(0)("Fecha_Inicio") = IIf(m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked, m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Value, DBNull.Value)
            ' Copies the controls into m_dSetDatosLO before it is sent to the server. The start
            ' date is stored only if its picker is ticked, and the licence and finishing dates are
            ' always stored as null, matching their hidden controls.
            m_dSetDatosLO.Tables("DatosObra").Rows(0)("Fecha_Licencia") = DBNull.Value
            m_dSetDatosLO.Tables("DatosObra").Rows(0)("Fecha_Finalizacion") = DBNull.Value
            m_dSetDatosLO.Tables("DatosObra").Rows(0)("Motivo_Solicitud") = m_frmMeFormLibroDeOrdenes.txtMotivoSolicitud.Text

            'Promotores
            m_dSetDatosLO.Tables("Promotores").Clear()
            Dim oRowAux As DataRow
            Dim sNombre As String
            ' Each people table is cleared and rebuilt from its text box: the text is split on |
            ' and each piece is trimmed, so "Ana | Luis" becomes rows Ana and Luis. Split always
            ' returns at least one piece, so an empty box would give one row with an empty name.
            ' The required boxes are checked as non-empty before saving, and the two optional
            ' tables below skip empty text.
            Dim sValores() As String = m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text.Split("|")
            For Each sNombre In sValores
                oRowAux = m_dSetDatosLO.Tables("Promotores").NewRow
                oRowAux("Nombre") = sNombre.Trim
                m_dSetDatosLO.Tables("Promotores").Rows.Add(oRowAux)
            Next
            'DirectoresObra
            m_dSetDatosLO.Tables("DirectoresObra").Clear()
            sValores = m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text.Split("|")
            For Each sNombre In sValores
                oRowAux = m_dSetDatosLO.Tables("DirectoresObra").NewRow
                oRowAux("Nombre") = sNombre.Trim
                m_dSetDatosLO.Tables("DirectoresObra").Rows.Add(oRowAux)
            Next
            'DirectoresEjecucion
            m_dSetDatosLO.Tables("DirectoresEjecucion").Clear()
            sValores = m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text.Split("|")
            For Each sNombre In sValores
                oRowAux = m_dSetDatosLO.Tables("DirectoresEjecucion").NewRow
                oRowAux("Nombre") = sNombre.Trim
                m_dSetDatosLO.Tables("DirectoresEjecucion").Rows.Add(oRowAux)
            Next
            'Constructor
            m_dSetDatosLO.Tables("Constructores").Clear()
            sValores = m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text.Split("|")
            For Each sNombre In sValores
                oRowAux = m_dSetDatosLO.Tables("Constructores").NewRow
                oRowAux("Nombre") = sNombre.Trim
                m_dSetDatosLO.Tables("Constructores").Rows.Add(oRowAux)
            Next
            'CoordinadorSS
            m_dSetDatosLO.Tables("CoordinadoresSS").Clear()
            ' The safety coordinator table stays empty when its box is blank, instead of getting a
            ' single row with an empty name.
            If m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text <> "" Then
                sValores = m_frmMeFormLibroDeOrdenes.TextBoxCoordinadorSS.Text.Split("|")
                For Each sNombre In sValores
                    oRowAux = m_dSetDatosLO.Tables("CoordinadoresSS").NewRow
                    oRowAux("Nombre") = sNombre.Trim
                    m_dSetDatosLO.Tables("CoordinadoresSS").Rows.Add(oRowAux)
                Next
            End If
            m_dSetDatosLO.Tables("proyectistas").Clear()
            If m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text <> "" Then
                sValores = m_frmMeFormLibroDeOrdenes.TextBoxProyectista.Text.Split("|")
                For Each sNombre In sValores
                    oRowAux = m_dSetDatosLO.Tables("proyectistas").NewRow
                    oRowAux("Nombre") = sNombre.Trim
                    m_dSetDatosLO.Tables("proyectistas").Rows.Add(oRowAux)
                Next
            End If





        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Issues a new book. RecuperarDatosForm runs first so the DataSet carries the edited people
    ''' and dates. EmitirLibroOrdenes then receives the expediente, the resolved document, the
    ''' chosen format, the DataSet and the connected user. This method does not reload; its callers
    ''' run Refrescar afterwards.
    ''' </summary>
    Private Sub GuardarNuevoLibro()

        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            RecuperarDatosForm()
            Dim idDocumento As Integer
            idDocumento = GetIdDocumento()
            oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
            oExpediente.EmitirLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, _
                                           idDocumento, _
                                           -1, _
                                           m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue, _
                                           m_dSetDatosLO, _
                                           True, _
                                           EstadoDeUsuario.UsuarioConectado, _
                                           -1)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try

    End Sub

    '********************************************************************************
    '********************************************************************************

    Private Function GetIdOrdenSeleccionado() As Integer
        ' The Libro cell of the selected row holds OrdenLO, or Id_Orden for a book without one.
        Dim oLibro As Object = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Cells("Libro").Value
        ' For example, a Libro cell of 7 first matches a row with OrdenLO 7; if there is none, it
        ' matches the row with Id_Orden 7 and no OrdenLO. Both searches cover every book in the
        ' DataSet, not only the current document's books, and an empty result makes oRows(0)
        ' throw.
        Dim oRows() As DataRow = m_dSetDatosLO.Tables("LibrosOrdenes").Select("OrdenLO = " & oLibro)
        If oRows.Length = 0 Then
            oRows = m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & oLibro & " And OrdenLO Is Null")
        End If
        ' The row's Id_Orden is returned; that is the key the server calls and the later
        ' Select("Id_Orden = ...") lookups use.
        Return CInt(oRows(0)("Id_Orden"))
    End Function

    ''' <summary>
    ''' Updates the selected book from the controls. It does nothing when no row is selected.
    ''' </summary>
    Private Sub ModificarDatosLibro()
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim iOrden As Integer
        Try
            If m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows.Count > 0 Then
                ' The grid's Libro column shows OrdenLO, or Id_Orden for a book without one, and
                ' is resolved to its Id_Orden. If nothing matches, indexing (0)
                ' throws and the handler converts the error to LogSavedException.
                iOrden = GetIdOrdenSeleccionado()
                Dim indice As Integer
                ' The row index is taken before Refrescar rebuilds the grid and is selected again
                ' afterwards. Selecting by index relies on the reload giving the same row order,
                ' which the Fecha_Expedicion DESC sort keeps as long as no expedition date
                ' changes.
                indice = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Index
                RecuperarDatosForm()
                oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
                ' The new state comes from cmbEstatus and the old one from the cached book row, so
                ' the server receives both. The printed flag and cancellation reason come from
                ' their controls, and the DataSet carries the people written by
                ' RecuperarDatosForm.
                oExpediente.ModificarDatosLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, _
                                                       iOrden, _
                                                       Nothing, _
                                                       m_frmMeFormLibroDeOrdenes.cmbEstatus.SelectedValue, _
                                                       m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Estado"), _
                                                       m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked, m_frmMeFormLibroDeOrdenes.txtMotivoAnulacion.Text, m_dSetDatosLO, New Object() {EstadoDeUsuario.UsuarioConectado})
                Refrescar()
                m_frmMeFormLibroDeOrdenes.GridLibros.Rows(indice).Selected = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

#End Region

#Region "Imprimir"

    Private Sub LeerContenidoImprimible()
        Try
            Dim oImagenAux As Image
            Dim oRowAux As DataRow
            Dim oFormAux As FormConfiguracionImpresion

            'Rellenamos el arrayC
            m_oContenidoImprimible = New ContenidoImprimible
            m_oContenidoImprimible.Imagen = ResourcesPool.GetBitmap("imgPegatina")
            With m_oContenidoImprimible
                .dInterlineado = 1.3

                .AñadirLinea(TABLA_LIBRO_ORDENES, 0, ResourcesPool.GetString("TextNumeroOrden"), m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text, 0)

                .AñadirLinea(TABLA_LIBRO_ORDENES, 0, ResourcesPool.GetString("TextExpediente") & ":", m_frmMeFormLibroDeOrdenes.CodigoExpediente, 57)


                .AñadirLinea(TABLA_LIBRO_ORDENES, 1, ResourcesPool.GetString("TextObra"), m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text, 0)
                .AñadirLinea(TABLA_LIBRO_ORDENES, 2, ResourcesPool.GetString("TextSituacionEtiquetasExpediente"), m_frmMeFormLibroDeOrdenes.WinLabelSituacionDato.Text, 0)
                .AñadirLinea(TABLA_LIBRO_ORDENES, 3, ResourcesPool.GetString("TextPropietario"), m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text, 0)
                .AñadirLinea(TABLA_LIBRO_ORDENES, 4, ResourcesPool.GetString("TextArquitectoLibroOrden"), m_frmMeFormLibroDeOrdenes.TextBoxArquitecto.Text, 0)
                .AñadirLinea(TABLA_LIBRO_ORDENES, 5, ResourcesPool.GetString("TextAparejador"), m_frmMeFormLibroDeOrdenes.TextBoxAparejador.Text, 0)
                .AñadirLinea(TABLA_LIBRO_ORDENES, 6, ResourcesPool.GetString("TextConstructor"), m_frmMeFormLibroDeOrdenes.TextBoxConstructor.Text, 0)
                ' An unticked date prints a single space, so the caption still appears with an
                ' empty value beside it.
                If m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Checked Then
                    .AñadirLinea(TABLA_LIBRO_ORDENES, 7, ResourcesPool.GetString("TextFechaExpedicion"), m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Text, 0)
                Else
                    .AñadirLinea(TABLA_LIBRO_ORDENES, 7, ResourcesPool.GetString("TextFechaExpedicion"), " ", 0)
                End If
                If m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Checked Then
                    .AñadirLinea(TABLA_LIBRO_ORDENES, 7, ResourcesPool.GetString("TextFechaInicioObra"), m_frmMeFormLibroDeOrdenes.DateTimePickerFInicio.Text, 46)
                Else
                    .AñadirLinea(TABLA_LIBRO_ORDENES, 7, ResourcesPool.GetString("TextFechaInicioObra"), " ", 46)
                End If


            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Consultar bbdd "
    ''' <summary>
    ''' Returns True when the selected grid row's Formato is not the Fisico text. It returns False
    ''' when that text is Fisico, and also when the grid or LibrosOrdenes has no rows or nothing is
    ''' selected, because the function then ends without a Return and gives the Boolean default.
    ''' </summary>
    Private Function esFormatoDigital() As Boolean
        Try
            Dim grid As DataGridView
            grid = m_frmMeFormLibroDeOrdenes.GridLibros
            If grid.Rows.Count > 0 AndAlso _
            grid.SelectedRows.Count > 0 AndAlso _
            Not m_dSetDatosLO.Tables("LibrosOrdenes") Is Nothing AndAlso _
            m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count > 0 Then

                Dim iRow As Integer
                iRow = grid.SelectedRows(0).Index
                If iRow < grid.Rows.Count And iRow >= 0 Then
                    If grid.Rows(iRow).Cells("Formato").Value = TiposFormatos.Fisico.ToString Then
                        Return False
                    Else
                        Return True
                    End If
                End If


            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Builds a five-key JSON text by joining strings, and puts it in TextBoxDatosCSACE so it can
    ''' be reviewed or sent by SolicitarIxmevio.
    ''' </summary>
    Private Sub cargartextoparaGenerarLOCSCAE()


        'Generamos un JSON con las siguientes lineas
        'Linea1      nº de libro - expediente - fecha de expedición
        'Linea2      Titulo de la obra
        'Linea3      Situacion
        'Linea4      Propietario
        'Linea5      Colegiado 1-2…-3

        Dim JsonLO As String

        Dim oColegiado As New Arquitecto
        Dim Línea1 As String
        Dim Línea2 As String
        Dim Línea3 As String
        Dim Línea4 As String
        Dim Línea5 As String
        Dim Coleigiado As String
        Dim colegiados As String

        Try
            ' line1 joins the book number, the part of CodigoExpediente before its first comma and
            ' the expedition date in short format. For example, number 5 and code 1234,7 give
            ' 5-1234- followed by the date. The code must contain a comma: otherwise IndexOf
            ' returns -1 and Substring(0, -1) throws.
            Línea1 = """line1"": """ & m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text & "-" _
                    & m_frmMeFormLibroDeOrdenes.CodigoExpediente.Substring(0, m_frmMeFormLibroDeOrdenes.CodigoExpediente.IndexOf(",")) & "-" _
                     & m_frmMeFormLibroDeOrdenes.DateTimePickerFExpedicion.Value.ToShortDateString & """"

            Línea2 = """line2"": """ & m_frmMeFormLibroDeOrdenes.TextBoxTitulo.Text & """"
            ' In the location text, empty segments ", ," collapse to "," and colons become
            ' hyphens.
            Línea3 = """line3"": """ & m_frmMeFormLibroDeOrdenes.WinLabelSituacionDato.Text.Replace(", ,", ",").Replace(":", "-") & """"
            Línea4 = """line4"": """ & m_frmMeFormLibroDeOrdenes.TextBoxPropietario.Text & """"

            'hay que buscar los colegiados. En funcion a cada uno hay que hacer la query del numeroDeColegiado.

            colegiados = ""

            For Each drRowColegiados As DataRow In m_dSetDatosLO.Tables("COLEGIADOS").Rows


                ' A row counts when its id_funcion text contains 31 anywhere; each such row is
                ' turned into an identifier by a server lookup on id_colegiado.
                If drRowColegiados("id_funcion").ToString.IndexOf("31") <> -1 Then
                    'aqui tenemos que hacer una query de esto pasandole el nombre
                    Coleigiado = oColegiado.GetNifFromIdColegiado(CInt(drRowColegiados("id_colegiado")))
                    Dim contador As Byte
                    ' contador is declared inside the loop without an initializer, so VB keeps its
                    ' value across iterations. The first match starts the list and each later one
                    ' is appended after a hyphen; for example, two matches give N1-N2.
                    contador = contador + 1
                    If contador = 1 Then
                        colegiados = Coleigiado
                    Else
                        colegiados = colegiados & "-" & Coleigiado
                    End If

                End If

            Next

            Línea5 = """line5"": """ & colegiados & """"

            ' The keys are written in the order line1 to line5, each one quoted with its value,
            ' and wrapped in braces.
            JsonLO = "{" & _
            Línea1 & "," & _
             Línea2 & "," & _
            Línea3 & "," & _
             Línea4 & "," & _
               Línea5 & "}"

            m_frmMeFormLibroDeOrdenes.TextBoxDatosCSACE.Text = JsonLO

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
#Region "Eventos Generados desde Botones Barra de Tareas siguiendo estructura de Tareas y Grupos dentro de ellas o Desde menu pop-up"

    ''' <summary>
    ''' Shows the selected book in the controls and updates the menus for it.
    ''' </summary>
    Friend Sub GridLibros_RowHeaderMouseClick()
        Try


            Dim grid As DataGridView
            grid = m_frmMeFormLibroDeOrdenes.GridLibros
            ' Acts only in Consulta, and only when the grid, its selection and LibrosOrdenes all
            ' have rows, so clicks during editing do nothing. Both format branches below set
            ' Consulta, so the format does not change the mode.
            If grid.Rows.Count > 0 AndAlso _
            grid.SelectedRows.Count > 0 AndAlso _
            Not m_dSetDatosLO.Tables("LibrosOrdenes") Is Nothing AndAlso _
            m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count > 0 AndAlso _
            m_iEstadoForm = TiposEstadosForm.Consulta Then
                Dim iRow As Integer
                iRow = grid.SelectedRows(0).Index
                If iRow < grid.Rows.Count And iRow >= 0 Then
                    If grid.Rows(iRow).Cells("Formato").Value = TiposFormatos.Fisico.ToString Then
                        m_iEstadoForm = TiposEstadosForm.Consulta

                    Else
                        m_iEstadoForm = TiposEstadosForm.Consulta
                    End If

                    ' The mode is applied first so the controls are in view mode.
                    ' CargarDatosControles then fills them from the selected book, and
                    ' ComprobarEstadoDocumento enables the menus for that same book.
                    CambiarEstadoForm()
                    CargarDatosControles()
                    ComprobarEstadoDocumento()
                Else
                    m_iEstadoForm = TiposEstadosForm.Consulta
                    CambiarEstadoForm()
                    LimpiarForm()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub WinButtonCancelar_Click()

        ' The reload also puts the selection back on the first grid row and sets the mode Load
        ' chooses.
        Try
            'Cuando cancela se reesblece el estado anterior del formulario y el estado del documento 
            Refrescar()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Validates, then either issues a new book or updates the selected one, depending on the
    ''' current edit mode. Consulta and the IXMEVIO mode save nothing.
    ''' </summary>
    Friend Sub WinButtonGuardar_Click()
        Try
            'validamos los campos obligatorios
            If ComprobarCamposObligatorios() Then
                ' Finally restores the default cursor even when saving throws. When validation
                ' fails, nothing else runs and the focus stays on the field that
                ' ComprobarCamposObligatorios selected.
                m_frmMeFormLibroDeOrdenes.Cursor = Cursors.WaitCursor

                Select Case m_iEstadoForm
                    Case TiposEstadosForm.EditarNuevoFisico, TiposEstadosForm.EditarNuevoDigital
                        'Almacenar los datos en la tabla de Libro de Ordernes 
                        GuardarNuevoLibro()
                        ' Reloading returns the form to Consulta, because Load finds at least one book.
                        Refrescar()

                    Case TiposEstadosForm.EditarExistenteFisico, TiposEstadosForm.EditarExistenteDigital
                        'Almacenar los datos en la tabla Libro de Ordernes 
                        ModificarDatosLibro()

                    Case Else
                        Refrescar()

                End Select

                ' ModificarDatosLibro reloads and reselects the edited row itself, so it is
                ' not reloaded again here.

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frmMeFormLibroDeOrdenes.Cursor = Cursors.Default
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub LabelEnlaceArchivo_LinkClicked()
        ' Tag holds the Id_Archivo set by CargarDatosControles. The returned bytes go to
        ' Utilities.GetPdfFromBytes, whose resulting name is opened with IOUtils.StartFile.
        ' Nothing opens when the server returns Nothing.
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim bsArchivo() As Byte

        Try
            oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
            bsArchivo = oExpediente.GetArchivoLibroOrdenes(m_frmMeFormLibroDeOrdenes.LabelEnlaceArchivo.Tag, False)
            If Not bsArchivo Is Nothing Then
                Dim sNombreArchivo As String
                sNombreArchivo = Utilities.GetPdfFromBytes(bsArchivo, "")
                IOUtils.StartFile(sNombreArchivo)

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            bsArchivo = Nothing
            oExpediente = Nothing
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub cmbEstatus_SelectedIndexChanged()
        Dim Estado As TiposEstadosLibroOrdenes
        Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the expediente's own form by raising FormShow; the handler of that event shows it.
    ''' </summary>
    Friend Sub MostrarExpediente()

        Try
            Dim oNewForm As FormExpediente
            oNewForm = New FormExpediente(m_frmMeFormLibroDeOrdenes.IdExpediente)
            RaiseEvent FormShow(oNewForm, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
    ''' <summary>
    ''' Does nothing when no document resolves; ComprobarEstadoDocumento also disables this menu
    ''' entry in that case.
    ''' </summary>
    Friend Sub MenuIrADocumento()

        Try
            Dim iDocumento As Integer = GetIdDocumento()
            If Not iDocumento = -1 Then
                Dim oNewForm As FormDocumentos
                oNewForm = New FormDocumentos(m_frmMeFormLibroDeOrdenes.IdExpediente, iDocumento)
                RaiseEvent FormShow(oNewForm, True)

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#Region "toolBar: Opciones Menu"

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub MenuNuevo()
        ' Switches to creating a digital book. The mode is set first so CambiarEstadoForm opens
        ' the fields, then RellenarFormParaNuevo fills in the defaults, and finally the server is
        ' asked for the new book's numbers.
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim iNumLibrosGenerados As Integer
        Dim iOrden As Integer
        Dim iIdLibroOrden As Integer
        Dim sCodigo As String
        Try
            m_iEstadoForm = TiposEstadosForm.EditarNuevoDigital

            CambiarEstadoForm()

            RellenarFormParaNuevo()

            oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
            oExpediente.GetDatosNuevoLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, iNumLibrosGenerados, iOrden, iIdLibroOrden, sCodigo)

            ' TextBoxNumero and txtNumOrden show whatever iNumLibrosGenerados and iOrden hold
            ' after GetDatosNuevoLibroOrdenes returns.
            m_frmMeFormLibroDeOrdenes.TextBoxNumero.Text = iNumLibrosGenerados
            m_frmMeFormLibroDeOrdenes.txtNumOrden.Text = iOrden
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub MenuConfirmarBorrador()
        ' Moves the selected book to BorradorConfirmado. It passes the cached state as the old
        ' state and the current printed flag, so that flag stays as it was. It neither reloads nor
        ' checks the current state; ConfirmarRevAdm calls it only for a Borrador book and reloads
        ' afterwards when asked to.
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim iOrden As Integer
        Dim bImpreso As Boolean
        Try
            iOrden = GetIdOrdenSeleccionado()
            Dim indice As Integer
            indice = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Index
            ' Impresion is compared with 1, so any other value counts as not printed.
            ' MenuRecepcionar and MenuAnular use the same rule.
            If m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Impresion") = 1 Then
                bImpreso = True
            Else
                bImpreso = False
            End If
            oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
            oExpediente.ModificarDatosLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, _
                                                   iOrden, _
                                                   Nothing, _
                                                   TiposEstadosLibroOrdenes.BorradorConfirmado, _
                                                   m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Estado"), _
                                                   bImpreso, "", Nothing, New Object() {EstadoDeUsuario.UsuarioConectado})
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub MenuEmitir()
        ' Follows the same path as saving a new book: validate, issue through GuardarNuevoLibro,
        ' then reload so the grid shows the new book. It does not look at m_iEstadoForm.
        Try
            If ComprobarCamposObligatorios() Then
                m_frmMeFormLibroDeOrdenes.Cursor = Cursors.WaitCursor

                GuardarNuevoLibro()
                Refrescar()

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frmMeFormLibroDeOrdenes.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Picks the edit mode from the selected row's Formato text: Fisico gives EditarExistenteFisico
    ''' and Digital gives EditarExistenteDigital. Any other text, or no usable selection, leaves the
    ''' mode unchanged.
    ''' </summary>
    Friend Sub MenuEditar()
        Try
            If Not m_frmMeFormLibroDeOrdenes.GridLibros Is Nothing AndAlso _
                Not m_frmMeFormLibroDeOrdenes.GridLibros.Rows.Count <= 0 AndAlso _
                Not m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows.Count <= 0 AndAlso _
                Not m_dSetDatosLO.Tables("LibrosOrdenes") Is Nothing AndAlso _
                Not m_dSetDatosLO.Tables("LibrosOrdenes").Rows.Count <= 0 Then
                Dim iRow As Integer
                iRow = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Index
                If iRow < m_frmMeFormLibroDeOrdenes.GridLibros.Rows.Count And iRow >= 0 Then
                    If m_frmMeFormLibroDeOrdenes.GridLibros.Rows.Item(iRow).Cells("Formato").Value = TiposFormatos.Fisico.ToString Then
                        m_iEstadoForm = TiposEstadosForm.EditarExistenteFisico
                    ElseIf m_frmMeFormLibroDeOrdenes.GridLibros.Rows.Item(iRow).Cells("Formato").Value = TiposFormatos.Digital.ToString Then
                        m_iEstadoForm = TiposEstadosForm.EditarExistenteDigital
                    End If
                End If
            End If


            ' A format combo value equal to TiposFormatosLO.Digital overrides both choices with
            ' EditarExistenteDigitalIXMEVIO, in which saving only reloads.
            If m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue = TiposFormatosLO.Digital Then
                m_iEstadoForm = TiposEstadosForm.EditarExistenteDigitalIXMEVIO
            End If
            ' CambiarEstadoForm turns the print and delete entries off for the edit modes.
            ' ComprobarEstadoDocumento then applies the per-state menu rules again for the
            ' selected book.
            CambiarEstadoForm()
            ComprobarEstadoDocumento()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub MenuRecepcionar()
        ' Asks for a reception date, prefilled with the current time. On OK, it moves the selected
        ' book to Recepcionado with that date and keeps its printed flag. Cancelling the dialog
        ' changes nothing.
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Try
            Dim frmSeleccion As FormComboSeleccion
            frmSeleccion = New FormComboSeleccion(Now)
            frmSeleccion.TituloForm = ""
            frmSeleccion.TituloLabel = ResourcesPool.GetString("TextFechaRecepcion")
            frmSeleccion.Width = 400
            If frmSeleccion.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim dtFechaRecepcion As Date
                Dim iOrden As Integer
                Dim iIndice As Integer
                Dim bImpreso As Boolean

                dtFechaRecepcion = frmSeleccion.dtValorSeleccionado
                iOrden = GetIdOrdenSeleccionado()

                ' The index is stored before the reload so the same grid row can be selected again
                ' afterwards.
                iIndice = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Index

                If m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Impresion") = 1 Then
                    bImpreso = True
                Else
                    bImpreso = False
                End If

                oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
                oExpediente.ModificarDatosLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, iOrden, dtFechaRecepcion, _
                                                       TiposEstadosLibroOrdenes.Recepcionado, m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Estado"), _
                                                       bImpreso, _
                                                       "", Nothing, New Object() {EstadoDeUsuario.UsuarioConectado})
                Refrescar()
                m_frmMeFormLibroDeOrdenes.GridLibros.Rows(iIndice).Selected = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub MenuAnular()
        ' Asks for a reason and, on OK, moves the book to Anulado and sends that reason, which
        ' CargarDatosControles later shows for Anulado books. Nothing here checks whether the
        ' reason is empty.
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            Dim frmInput As FormInputBox
            frmInput = New FormInputBox()
            frmInput.ResourceKeyForText = ""
            frmInput.ResourceKeyForQuestion = "TextMotivoAnulacion"
            frmInput.StartPosition = FormStartPosition.CenterParent
            frmInput.ApplyStyle(Constantes.oEstilo)
            frmInput.ChangeLanguage(ResourcesPool.Manager)
            frmInput.Respuesta = ""

            If frmInput.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim sMotivoAnulacion As String
                sMotivoAnulacion = frmInput.Respuesta.ToString()
                Dim iOrden As Integer = GetIdOrdenSeleccionado()
                Dim indice As Integer = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Index
                Dim bImpreso As Boolean
                If m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Impresion") = 1 Then
                    bImpreso = True
                Else
                    bImpreso = False
                End If
                oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
                oExpediente.ModificarDatosLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, iOrden, Nothing, TiposEstadosLibroOrdenes.Anulado, m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Estado"), bImpreso, sMotivoAnulacion, Nothing, New Object() {EstadoDeUsuario.UsuarioConectado})
                Refrescar()
                m_frmMeFormLibroDeOrdenes.GridLibros.Rows(indice).Selected = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub MenuEliminar()
        ' Deletes the selected book on the server and reports success or failure with a message.
        ' It reloads in both cases so the grid matches the server.
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            If m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows.Count > 0 Then
                Dim iOrden As Integer
                iOrden = GetIdOrdenSeleccionado()

                oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()

                If oExpediente.EliminarLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, iOrden) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextLibroEliminado"))
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextLibroNoEliminado"))
                End If

                Refrescar()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub MenuMarcarImpreso()
        ' After the user confirms with OK, the current state is passed as both the new and the old
        ' state, so only the printed flag changes, to True. For example, an Emitido book stays
        ' Emitido with Impresion set.
        Dim oExpediente As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageDeseaMarcarLibroOrdenesComoImpreso"), Windows.Forms.MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then

                Dim iOrden As Integer
                Dim bImpreso As Boolean
                Dim iIndice As Integer
                Dim iEstadoActual As Integer

                iOrden = GetIdOrdenSeleccionado()

                iIndice = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Index
                iEstadoActual = m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Estado")


                bImpreso = True

                oExpediente = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
                oExpediente.ModificarDatosLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, iOrden, Nothing, iEstadoActual, iEstadoActual, bImpreso, "", Nothing, New Object() {EstadoDeUsuario.UsuarioConectado})

                Refrescar()
                m_frmMeFormLibroDeOrdenes.GridLibros.Rows(iIndice).Selected = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    Friend Sub ImprimirPegatinas()
        Try
            ' When TORNERA is set, labels print without asking about or storing the
            ' printed flag.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' When the printed box is clear, the user is asked whether to mark the book. Yes
                ' ticks the box and saves it, passing -1 as the new state and the cached state as
                ' the old one, whereas MenuMarcarImpreso repeats the current state. Both answers
                ' continue on to printing.
                If Not m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageDeseaMarcarLibroOrdenesComoImpreso"), Windows.Forms.MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        m_frmMeFormLibroDeOrdenes.Refresh()
                        m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked = True
                        If m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows.Count > 0 Then
                            Dim iOrden As Integer
                            Dim iIndice As Integer

                            iOrden = GetIdOrdenSeleccionado()

                            iIndice = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Index
                            Dim oExpediente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
                            oExpediente.ModificarDatosLibroOrdenes(m_frmMeFormLibroDeOrdenes.IdExpediente, iOrden, Nothing, -1, m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Orden = " & iOrden)(0)("Estado"), m_frmMeFormLibroDeOrdenes.checkBoxImpreso.Checked, "", Nothing, New Object() {EstadoDeUsuario.UsuarioConectado})

                            Refrescar()
                            m_frmMeFormLibroDeOrdenes.GridLibros.Rows(iIndice).Selected = True

                        End If
                    End If

                    m_frmMeFormLibroDeOrdenes.Refresh()
                End If
            End If
            ' LeerContenidoImprimible reads the controls as they are at this point. The result
            ' goes to FormConfiguracionImpresion together with the preview dialog's document,
            ' IdEntidadUsuario and CodigoDelegacion, and the form is shown through OnFormShow.
            LeerContenidoImprimible()
            Dim oForm As FormConfiguracionImpresion
            oForm = New FormConfiguracionImpresion(1, m_frmMeFormLibroDeOrdenes.PrintPreviewDialogLibroOrdenes.Document, _
                                                   m_oContenidoImprimible, EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.CodigoDelegacion)
            m_frmMeFormLibroDeOrdenes.OnFormShow(oForm, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    '*******************************************************************************
    '*******************************************************************************

    Friend Function ConfirmarRevAdm(ByVal bRefrescar As Boolean) As Boolean
        ' Confirms the administrative review for the resolved document and returns whether it is
        ' now confirmed. It returns True straight away when the review was already confirmed.
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim iAprobado As Integer
        Dim iIdDocumento As Integer
        Dim iIndice As Integer
        Dim iEstadoLibro As TiposEstadosLibroOrdenes
        Try

            iIdDocumento = GetIdDocumento()

            iIndice = 0
            ' With no book row for the document, iEstadoLibro keeps its default and iIndice stays
            ' 0. When a row exists, the grid must have a selected row for its index to be read.
            If m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento).Length > 0 Then
                iEstadoLibro = CInt(m_dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Documento = " & iIdDocumento)(0)("Estado"))
                iIndice = m_frmMeFormLibroDeOrdenes.GridLibros.SelectedRows(0).Index
            End If
            'Si no esta revisado administrativo y es diferente de -1 . Cuando no es -1 es porque esta guardado en el documento
            If Not m_bRevisadoAdministrativo AndAlso iIdDocumento <> -1 AndAlso _
                Not iEstadoLibro = TiposEstadosLibroOrdenes.Anulado Then


                oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()

                ' ComprobarAprobadoAdministrativo returns a code. 1 lets the user confirm; 0, -1
                ' and -2 each show a different message and leave the review unconfirmed; any other
                ' value does nothing.
                iAprobado = oDocumento.ComprobarAprobadoAdministrativo(m_frmMeFormLibroDeOrdenes.IdExpediente, iIdDocumento)
                If iAprobado = 1 Then

                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextConfirmarRevisionAdministrativa"), _
                                               MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                        ' A Borrador book is moved to BorradorConfirmado before the document state
                        ' is recorded as AprobadoAdministrativo. The flag is then set so the
                        ' return value shows the confirmation.
                        If iEstadoLibro = TiposEstadosLibroOrdenes.Borrador Then
                            ' si el libro está solicitado, se pasa a confirmar borrador 
                            MenuConfirmarBorrador()
                        End If
                        oDocumento.InsertarEstadoDocumento(iIdDocumento, _
                                                           m_frmMeFormLibroDeOrdenes.IdExpediente, _
                                                           SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoAdministrativo, _
                                                           New Object() {EstadoDeUsuario.UsuarioConectado})
                        m_frmMeFormLibroDeOrdenes.WinMenuRevisionAdm.PictureVisible = True
                        m_bRevisadoAdministrativo = True
                    End If


                ElseIf iAprobado = 0 Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDatosTecnicosEconomicos"))
                ElseIf iAprobado = -1 Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDocumentacionDeRenunciaOtrosTecnicos"))
                ElseIf iAprobado = -2 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFaltaFuncionesCese"))
                End If
            End If

            ' With bRefrescar, the screen reloads and row iIndice is selected again.
            ' AprobadoTecnico passes False, so its visado form opens without a reload in between.
            If bRefrescar Then
                Refrescar()
                m_frmMeFormLibroDeOrdenes.GridLibros.Rows(iIndice).Selected = True
            End If
            Return m_bRevisadoAdministrativo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oDocumento = Nothing
        End Try

    End Function

    '*******************************************************************************
    '*******************************************************************************

    Friend Sub AprobadoTecnico()
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim oFormlibroDeordenes As FormVisado
        Dim oDialog As Windows.Forms.DialogResult
        Dim iIdDocumento As Integer
        Dim bConfirmoRevAdm As Boolean
        Dim bPasoValidaciones As Boolean

        Try
            iIdDocumento = GetIdDocumento()
            ' Does nothing once the technical approval has been recorded. A format combo value of
            ' TiposFormatosLO.Digital skips the required-field check through OrElse; any other
            ' format must pass it.
            If Not m_bAprobadoTecnico Then

                If m_frmMeFormLibroDeOrdenes.cmbFormato.SelectedValue = TiposFormatosLO.Digital OrElse ComprobarCamposObligatorios() Then

                    m_frmMeFormLibroDeOrdenes.Cursor = Cursors.WaitCursor

                    ' The administrative review must already be confirmed, or be confirmed now,
                    ' before the visado form opens.
                    If ConfirmarRevAdm(False) Then
                        Dim NumExpYDocYano As String
                        ' The visado form needs the expediente code and the document together. A
                        ' code that already contains a comma is used as it is; otherwise the
                        ' document is appended, so code 1234 with document 7 gives 1234,7.
                        If m_frmMeFormLibroDeOrdenes.CodigoExpediente.Contains(",") Then
                            NumExpYDocYano = m_frmMeFormLibroDeOrdenes.CodigoExpediente
                        Else
                            NumExpYDocYano = m_frmMeFormLibroDeOrdenes.CodigoExpediente & "," & iIdDocumento.ToString
                        End If

                        Dim iDelegacionTramite As Integer
                        Dim iDocumento As Integer
                        oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                        ' DameDelegacionTramite must return at least one row.
                        ' Id_Delegacion_Tramite from row 0 and the ID from iDameIdTituloDocumento
                        ' are passed to FormVisado together with TiposFormatos.Digital.
                        iDelegacionTramite = oDocumento.DameDelegacionTramite(m_frmMeFormLibroDeOrdenes.IdExpediente, iIdDocumento).Rows(0)("Id_Delegacion_Tramite")
                        iDocumento = oDocumento.iDameIdTituloDocumento(m_frmMeFormLibroDeOrdenes.IdExpediente, iIdDocumento)

                        oFormlibroDeordenes = New FormVisado(m_frmMeFormLibroDeOrdenes.IdExpediente, iIdDocumento, _
                                                             NumExpYDocYano, True, TiposFormatos.Digital, iDocumento, iDelegacionTramite)
                        RaiseEvent FormShow(oFormlibroDeordenes, True)
                    End If

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            m_frmMeFormLibroDeOrdenes.Cursor = Cursors.Default
            oDocumento = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Opens another FormLibroDeOrdenesNuevo for the same expediente. It passes only the part of
    ''' CodigoExpediente before the first comma (1234,7 gives 1234), and the other arguments are
    ''' empty or Nothing.
    ''' </summary>
    Friend Sub MenuVerTodos()
        Try
            Dim frmLibroOrdenes As FormLibroDeOrdenesNuevo
            frmLibroOrdenes = New FormLibroDeOrdenesNuevo(m_frmMeFormLibroDeOrdenes.IdExpediente, _
                                                          m_frmMeFormLibroDeOrdenes.CodigoExpediente.Split(",")(0), "", Nothing, Nothing, "", "")
            RaiseEvent FormShow(frmLibroOrdenes, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Loads the CSAE text for the resolved document from the server into TextBoxDatosCSACE. Unlike
    ''' most methods here, an error is only logged and not rethrown, so the caller never sees it and
    ''' the box keeps its previous text.
    ''' </summary>
    Friend Sub buttonLOIxmevio()

        Dim oExpediente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim iNumOrden As Integer
        Dim sTextoLOIxmevio As String

        Try

            iNumOrden = GetIdDocumento()

            sTextoLOIxmevio = oExpediente.CargarTextoLOCSCAE(Me.m_frmMeFormLibroDeOrdenes.IdExpediente, iNumOrden)

            m_frmMeFormLibroDeOrdenes.TextBoxDatosCSACE.Text = sTextoLOIxmevio

        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the text in TextBoxDatosCSACE with the expediente and the resolved document, and shows
    ''' the server's answer. An empty box only produces a message. Errors are logged and their
    ''' message is shown to the user instead of being rethrown.
    ''' </summary>
    Friend Sub SolicitarIxmevio()
        Dim oExpediente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        Dim iNumOrden As Integer

        Try
            iNumOrden = GetIdDocumento()
            If Not m_frmMeFormLibroDeOrdenes.TextBoxDatosCSACE.Text = "" Then
                Dim sResultado As String
                sResultado = oExpediente.SolicitarLOCSCAE(m_frmMeFormLibroDeOrdenes.IdExpediente, iNumOrden, m_frmMeFormLibroDeOrdenes.TextBoxDatosCSACE.Text)
                WinMsgForm.ShowMsg(sResultado)
            Else
                WinMsgForm.ShowMsg("Sin texto ")
            End If

        Catch ex As Exception
            'Modificaciones CSAE  26/01/2022
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ex.Message)
        End Try
    End Sub


#End Region

#Region "Propiedades"


#End Region


#End Region

End Class
