' Drives a form that shows, edits, creates, deletes and prints the Libro_Incidencias rows of one
' expediente, one book at a time. Load reads the colegio and delegation names, fills the
' expediente labels, builds a TablesManagerData filtered on the form's IdExpediente and loads the
' rows into m_dSetLibroIncidencias, whose table is also the one SaveTable writes back. Controls
' and table meet only in CargarRowLibroIncidencias (row to controls) and in GuardarCambios or
' GuardarNuevaIncidencia (controls to row and database). The shared fields m_iRowIndiceActual (a
' 1-based position), m_iNumRows and m_bNuevaIncidencia decide which row is shown and which save
' path runs, and the record navigator moves them once m_bYaFormLoad is set. ModoConsulta and
' ModoEdicion switch between read-only and edit states, and PermisosDelegacion runs after
' ModoConsulta to apply delegation restrictions outside TORNERA.
Imports System.Configuration
Imports Generic
Imports Generic.DataManager
Imports Generic.DataManager.Server
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Filters
Imports Gui
Imports Gui.Forms
Imports Gui.Forms.WinThreeStatesMenuItem
Imports Gui.Controls
Imports Gui.Controls.WinSolapas
Imports Gui.Controls.WinSolapas.WinSolapa
Imports Gui.Controls.WinTreeView.WinNodoTreeView
Imports Gui.Controls.WinLookupControl
Imports System.Drawing.Printing
Imports Gui.Application.ChangeLnguageForms
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Entidades.Classes.Objects
Imports SolteVan.ComponentesDeServidor

''' <summary>
''' Holds the behaviour behind FormLibroDeIncidencias: the form instance is passed in and every
''' control change goes through m_frmMeFormLibroDeIncidencias, while the Friend methods, named after
''' the form's load, button and navigator events, are the entry points.
''' </summary>
Public Class FormLibroDeIncidenciasCode
    Inherits Object

#Region "REGION NO EDITABLE"


#Region "ATRIBUTOS"

    ''' <summary>
    ''' Resource key, not message text: it is passed to ResourcesPool.GetString when a save is
    ''' attempted with the Fecha picker unchecked.
    ''' </summary>
    Private MSG_ERROR_FECHA_LIBRO_INCIDENCIAS As Object = "TextNoFechaLibroIncidencias"


    ''' <summary>
    ''' The form whose controls, context menu and record navigator every method reads and writes; it
    ''' also supplies IdExpediente, CodigoExpediente and CodigoArchivoExpediente.
    ''' </summary>
    Dim m_frmMeFormLibroDeIncidencias As FormLibroDeIncidencias


#End Region

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' Only stores its arguments; no data is read until FormLibroDeIncidencias_Load runs. The
    ''' encargantes, title, situation and municipality are used later to prefill a new book, to fill
    ''' the expediente labels and to build the printout.
    ''' </summary>
    Public Sub New(ByRef frmLibroDeIncidencias As FormLibroDeIncidencias, ByVal dTableEncargantes As System.Data.DataTable, ByVal sTitulo As String, ByVal sSituacion As String, ByVal sMunicipio As String)

        MyBase.New()

        ' The same handler closes every method in this class: a LogSavedException is rethrown as
        ' is, because it was already logged further in, and any other exception is written to the
        ' remote log and replaced by a new LogSavedException. Callers therefore see one exception
        ' type, and an error is logged where it first occurs rather than again by each caller.
        Try
            m_frmMeFormLibroDeIncidencias = frmLibroDeIncidencias
            ' Copy takes the table's structure and rows, so later changes to the caller's table do
            ' not reach the defaults built in AñadirCamposPorDefecto. A Nothing table makes this
            ' call throw, which surfaces as LogSavedException.
            m_dTableNuevosEncargantes = dTableEncargantes.Copy
            m_sNuevoTitulo = sTitulo
            m_sSituacion = sSituacion
            m_sMunicipio = sMunicipio

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#End Region

#Region "REGION EDITABLE"

#Region "ATRIBUTOS"

    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)


    'CONSTANTES
    Private Const IMAGEN_LOGO_TORTAFEN As String = "logoTORTAFEN"


    'OTROS
    Private m_oTablesManagerData As Generic.DataManager.Client.TablesManagerData
    'Datos del libro de incidencias
    Private m_dSetLibroIncidencias As DataSet
    Private m_iUltimoRecordVisualizado As Integer
    ''' <summary>
    ''' 1-based position of the shown row; row access through it is Rows(m_iRowIndiceActual - 1). It
    ''' starts at 0, and it is not moved while a new book is being created, so Cancel can return to
    ''' the row shown before.
    ''' </summary>
    Private m_iRowIndiceActual As Integer
    ''' <summary>
    ''' Cached row count of the loaded table. Outside load it is refreshed only by a successful
    ''' insert, and the navigator handler compares the chosen record with it: a record above it
    ''' starts a new book.
    ''' </summary>
    Private m_iNumRows As Integer
    ''' <summary>
    ''' Chooses the save path in WinButtonGuardar_Click: True inserts a row through
    ''' GuardarNuevaIncidencia, False updates the current row through GuardarCambios.
    ''' NuevaIncidencia and an empty load set it; EditarDatos and Cancel clear it.
    ''' </summary>
    Private m_bNuevaIncidencia As Boolean
    ''' <summary>
    ''' Set at the end of the first load; until then the navigator handler ignores record changes,
    ''' so none reported while the navigator bounds are being set up loads rows or starts a new
    ''' book.
    ''' </summary>
    Private m_bYaFormLoad As Boolean
    ''' <summary>
    ''' Id of the shown row, taken in CargarRowLibroIncidencias, or of the book being created, taken
    ''' from the server in NuevoNumeroOrdenAnual. Eliminar deletes by it, GuardarNuevaIncidencia
    ''' stores it as the key, and ModoConsulta tests whether it is negative.
    ''' </summary>
    Private m_iIdIncidencia As Integer
    Private m_oContenidoImprimible As SolteVan.EvlaRex.InformesEImpresion.ContenidoImprimible
    ''' <summary>
    ''' Private copy of the encargantes given to the constructor; the 'nombre' column of each row is
    ''' joined into the Propietario default of a new book.
    ''' </summary>
    Private m_dTableNuevosEncargantes As System.Data.DataTable
    Private m_sNuevoTitulo As String
    Private m_sSituacion As String
    Private m_sMunicipio As String
    Private m_sColegio As String
    Private m_sDelegacion As String
    ''' <summary>
    ''' Codigo_Delegacion of the first matching row of the digital delegation's data, read only
    ''' outside TORNERA. ControlesModoConsultaDelegacion compares it with the first two characters
    ''' of the archive code to decide whether menu item 1 stays enabled.
    ''' </summary>
    Private m_sDelegacionCodigo As String


#Region "TABLA LIBRO_INCIDENCIAS"

    ''' <summary>
    ''' Table and column names sent to TablesManagerData and used to index DataRow items; the same
    ''' strings read the rows back, so they must match the database columns.
    ''' </summary>
    Private Const TABLA_LIBRO_INCIDENCIAS As String = "Libro_Incidencias"
    Private Const CAMPO_ID_INCIDENCIA As String = "Id_Incidencia"
    Private Const CAMPO_ID_EXPEDIENTE As String = "Id_Expediente"
    Private Const CAMPO_NUM_ORD_ANUAL As String = "Num_Ord_Anual"
    Private Const CAMPO_TITULO As String = "Titulo"
    Private Const CAMPO_FECHA_PRESENTACION As String = "Fecha_Presentacion"
    Private Const CAMPO_FECHA_APROBACION As String = "Fecha_Aprobacion"
    Private Const CAMPO_AUTOR_PLAN_SEGURIDAD As String = "Autor_Plan_Seguridad"
    Private Const CAMPO_COORDINADORSS As String = "CoordinadorSS"
    Private Const CAMPO_AUTORIDAD_LABORAL_RECEPTORA As String = "Autoridad_Laboral_Receptora"
    Private Const CAMPO_DIRECCION_FACULTATIVA As String = "Direccion_Facultativa"
    Private Const CAMPO_CONSTRUCTOR As String = "Constructor"
    Private Const CAMPO_PROPIETARIO As String = "Propietario"
    Private Const CAMPO_FECHA As String = "Fecha"
    Private Const CAMPO_COLEGIO As String = "Colegio"
    Private Const CAMPO_DELEGACION As String = "Delegacion"
    Private Const CAMPO_OFICINA_SUPERVISION As String = "Oficina_Supervision"
    Private Const CAMPO_IMPRESION As String = "Impresion"

#End Region

#Region "INDEX DE LOS BOTONES EN EL CONTEXT MENU EN CONSULTA"

    ''' <summary>
    ''' EDITAR_INDEX selects the group in WinXPContextMenuGroup whose items 0, 1 and 2 the mode and
    ''' permission methods switch on and off.
    ''' </summary>
    Private Const EDITAR_INDEX As Integer = 0
    Private Const IMPRIMIR_INDEX As Integer = 1
    Private Const ELIMINAR_INDEX As Integer = 2

#End Region

#End Region

#Region "METODOS"

    ''' <summary>
    ''' Loads or reloads everything for the form's expediente and shows the first book. Order
    ''' matters: the colegio and delegation names must exist before a new book is prefilled,
    ''' TablesManagerData must be configured before the data is fetched, and the row count must be
    ''' known before the navigator and ModoConsulta use it. Eliminar calls this again to refresh
    ''' after a delete.
    ''' </summary>
    Friend Sub FormLibroDeIncidencias_Load()

        Try

            ' The digital delegation id comes from the CodDelegacionDigital application setting
            ' and is concatenated into the filter text. Under TORNERA this lookup is skipped and
            ' m_sDelegacionCodigo keeps its current value.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Dim BDCache As New CacheBDCliente
                Dim dSet As New DataSet
                BDCache.DameTabla(dSet, "Datos_Entidades_Colegios_Delegaciones", "id_entidad_delegacion=" & System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital"))
                ' Only the first matching row is read; with no row the field keeps whatever value
                ' it already held, and the delegation comparison in
                ' ControlesModoConsultaDelegacion uses that.
                If dSet.Tables("Datos_Entidades_Colegios_Delegaciones").Rows.Count > 0 Then
                    m_sDelegacionCodigo = dSet.Tables("Datos_Entidades_Colegios_Delegaciones").Rows(0).Item("Codigo_Delegacion")
                End If
            End If

            CargarColegioDelegacion()
            CargarDatosExpediente()
            ' Preparamos el TablesManagerData
            ConfiguraTablesManagerData()
            ' Cargamos los datos
            CargarDataSetLibroIncidencias()
            ' Cached so the navigator handler and ModoConsulta need not recount the table.
            m_iNumRows = m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows.Count

            ' With rows, the navigator spans 1 to the count and the first row is shown: for 3
            ' books, MinRecord 1, CurrentRecord 1, MaxRecord 3 and Rows(0) in the controls.
            If m_iNumRows > 0 Then
                m_iRowIndiceActual = 1
                CargarRowLibroIncidencias(m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows(m_iRowIndiceActual - 1))
                m_frmMeFormLibroDeIncidencias.RecordNavigationControlIncidencias.MinRecord = 1
                m_frmMeFormLibroDeIncidencias.RecordNavigationControlIncidencias.CurrentRecord = 1
                m_frmMeFormLibroDeIncidencias.RecordNavigationControlIncidencias.MaxRecord = m_iNumRows

                ModoConsulta()
            Else
                ' With no rows all three navigator bounds are 0 and m_bNuevaIncidencia is raised,
                ' so the next save inserts a book. ModoConsulta then disables the three menu items
                ' because m_iNumRows is 0, while still setting AllowAddNew on the navigator.
                LimpiarControles()
                m_frmMeFormLibroDeIncidencias.RecordNavigationControlIncidencias.MinRecord = 0
                m_frmMeFormLibroDeIncidencias.RecordNavigationControlIncidencias.CurrentRecord = 0
                m_frmMeFormLibroDeIncidencias.RecordNavigationControlIncidencias.MaxRecord = m_iNumRows
                m_bNuevaIncidencia = True
                ModoConsulta()
            End If

            ' Set only after the navigator bounds are in place. On a reload from Eliminar the flag
            ' is already True, so it no longer holds back the navigator handler during that
            ' reload.
            m_bYaFormLoad = True
            ' Runs after ModoConsulta so that, outside TORNERA and without edit permission for the
            ' expediente's delegation, its read-only settings override the menu states
            ' ModoConsulta has just enabled.
            PermisosDelegacion()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Switches to edit mode for the shown book. Clearing m_bNuevaIncidencia makes the next save
    ''' update the current row instead of inserting one.
    ''' </summary>
    Friend Sub EditarDatos()

        Try

            ModoEdicion()
            m_bNuevaIncidencia = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Discards edits by reloading the controls from the stored row; controls reach the table only
    ''' through the save methods, so the row still holds the values of the last load or save.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()

        Try

            With m_frmMeFormLibroDeIncidencias

                ' m_iRowIndiceActual was not moved when a new book started, so this returns to the
                ' row shown before. Example: 3 books, book 2 shown, the user moves to record 4 to
                ' create one and cancels; Rows(1) is reloaded and the navigator is put back on 2.
                If m_iRowIndiceActual > 0 Then
                    CargarRowLibroIncidencias(m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows(m_iRowIndiceActual - 1))
                Else
                    LimpiarControles()
                End If

                ModoConsulta()
                ' Puts the navigator back on the stored index, since reaching past the last record
                ' to start a new book left it on a record with no row.
                .RecordNavigationControlIncidencias.CurrentRecord = m_iRowIndiceActual
                m_bNuevaIncidencia = False

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Saves the shown book after two checks: the Fecha picker must be checked and
    ''' ComprobarCambioAnoEnFecha must accept the year. A failed save shows the default error and
    ''' leaves the form in edit mode; a successful one reloads the saved row so the controls show
    ''' what the table now holds, then returns to consulta mode.
    ''' </summary>
    Friend Sub WinButtonGuardar_Click()

        Try

            If m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked Then

                ' When the table has rows, this compares the picker's year with the stored Fecha
                ' of the row at m_iRowIndiceActual; for a new book that is the row shown before
                ' creation began. A different year shows a message and nothing is saved.
                If ComprobarCambioAnoEnFecha() Then
                    Dim bGuardadoOk As Boolean

                    If m_bNuevaIncidencia Then
                        bGuardadoOk = GuardarNuevaIncidencia()
                        If bGuardadoOk Then
                            ' The new row is appended at the end of the table, so the 1-based
                            ' index moves to the last row, whichever record was shown before.
                            ' With 3 rows before, the new book is Rows(3) and the index becomes 4.
                            m_iRowIndiceActual = m_iNumRows
                        End If
                    Else
                        bGuardadoOk = GuardarCambios()
                    End If

                    ' For an insert, m_iRowIndiceActual already points at the appended row, so
                    ' this reloads the new book with the annual number assigned at save time.
                    If bGuardadoOk Then
                        CargarRowLibroIncidencias(m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows(m_iRowIndiceActual - 1))
                        ModoConsulta()
                    Else
                        ' Shown when SaveTable returned errors; m_bNuevaIncidencia and the edit
                        ' mode stay as they are, so the user can correct the fields and save
                        ' again.
                        WinMsgForm.ShowError(ResourcesPool.DefaultError)
                    End If
                End If

            Else
                ' Reached only when the picker is unchecked; the save is refused with the resource
                ' text named by MSG_ERROR_FECHA_LIBRO_INCIDENCIAS.
                If Not m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked Then WinMsgForm.ShowError(ResourcesPool.GetString(MSG_ERROR_FECHA_LIBRO_INCIDENCIAS))
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Outside TORNERA, an unprinted book may first be marked as printed. Printing is
    ''' offered either way.
    ''' </summary>
    Friend Sub Imprimir()

        Try
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = False Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageDeseaMarcarLibroIncidenciasComoImpreso"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        m_frmMeFormLibroDeIncidencias.Refresh()
                        'Asignamos numero oficial
                        If IsNumeric(m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text) AndAlso CDbl(m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text) < 0 Then
                            NuevoNumeroAnual()
                        End If
                        m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = True
                        ' Writes the controls, now with Impreso checked, into the current row
                        ' through GuardarCambios; ModoConsulta then shows the checkbox read-only
                        ' again.
                        GuardarCambios()
                        ModoConsulta()
                    End If
                    m_frmMeFormLibroDeIncidencias.Refresh()
                End If
            End If

            ' The printout is built from the control values, not from the table, so the text
            ' currently on screen is what gets printed.
            LeerContenidoImprimible()

            Dim oFormImprimir As SolteVan.EvlaRex.InformesEImpresion.FormConfiguracionImpresion
            ' The print dialog receives the form's PrintPreviewDialog1 document and the freshly
            ' built content, with the user's entity id and delegation code, and is shown through
            ' the form's OnFormShow with True as its second argument.
            oFormImprimir = New SolteVan.EvlaRex.InformesEImpresion.FormConfiguracionImpresion(1, m_frmMeFormLibroDeIncidencias.PrintPreviewDialog1.Document, m_oContenidoImprimible, EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.CodigoDelegacion)
            m_frmMeFormLibroDeIncidencias.OnFormShow(oFormImprimir, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation, with the book's number appended to the question, then deletes on the
    ''' server by expediente id and m_iIdIncidencia. A result above zero reloads the whole form,
    ''' re-fetching the table and resetting the navigator; zero or less leaves the form unchanged
    ''' and shows no message.
    ''' </summary>
    Friend Sub Eliminar()

        Try

            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBorrarLibroIncidencias") & " " & m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text, MessageBoxButtons.OKCancel) = DialogResult.OK Then
                Dim oExpedientes As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
                If oExpedientes.BorrarLibroDeIncidencias(m_frmMeFormLibroDeIncidencias.IdExpediente, m_iIdIncidencia) > 0 Then
                    FormLibroDeIncidencias_Load()
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Navigator handler: a record above m_iNumRows starts a new book without moving
    ''' m_iRowIndiceActual; a record from 1 to m_iNumRows shows that row in consulta mode and
    ''' reapplies delegation permissions; 0 or below loads nothing. Example with 3 books: record 2
    ''' loads Rows(1), record 4 calls NuevaIncidencia.
    ''' </summary>
    Friend Sub RecordNavigationControlIncidencias_CurrentRecordChanged(ByVal e As Syncfusion.Windows.Forms.CurrentRecordEventArgs)

        Try

            If m_bYaFormLoad Then
                Dim iRecordActual As Integer
                iRecordActual = CInt(e.Record)
                If iRecordActual > m_iNumRows Then
                    NuevaIncidencia()
                Else
                    If iRecordActual > 0 Then
                        CargarRowLibroIncidencias(m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows(iRecordActual - 1))
                        ModoConsulta()
                        PermisosDelegacion()
                    End If

                    ' Stored only on this branch, so after a request for a new book the index
                    ' still names the previously shown row, which Cancel and the year check rely
                    ' on.
                    m_iRowIndiceActual = iRecordActual
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ' Pone los controles en modo solo lectura (consulta)
    Private Sub ControlesModoConsultaDelegacion()

        Try

            With m_frmMeFormLibroDeIncidencias

                ' Used when the user lacks edit permission for the expediente's delegation: save,
                ' cancel and menu items 0 and 2 are disabled, the navigator stops allowing new
                ' records and the form goes to view mode.
                .WinButtonGuardar.Enabled = False
                .WinButtonCancelar.Enabled = False

                CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(0).Enabled = False
                CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(2).Enabled = False

                ' Menu item 1 stays available only when the first two characters of
                ' CodigoArchivoExpediente equal m_sDelegacionCodigo, the code read for the digital
                ' delegation in FormLibroDeIncidencias_Load; a code shorter than two characters
                ' makes Substring throw.
                If .CodigoArchivoExpediente.Substring(0, 2) = m_sDelegacionCodigo Then
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(1).Enabled = True
                Else
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(1).Enabled = False
                End If

                ' Reverses the AllowAddNew = True that ModoConsulta sets, since this method runs
                ' after it.
                .RecordNavigationControlIncidencias.AllowAddNew = False

                .ChangeDisplayMode(DisplayModes.View)

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ' Prepara la lista de tablas y columnas que se van a utilizar en el TablesManagerData, referente al libro de incidencias
    Private Sub ConfiguraTablesManagerData()

        Dim oTablesManagerColumn As Generic.DataManager.TablesManagerColumn

        Try

            ' Builds the column list that the server fetch and SaveTable use. A new
            ' TablesManagerData is created on every call, so a reload after Eliminar starts from
            ' an empty list instead of adding the columns twice.
            m_oTablesManagerData = New Generic.DataManager.Client.TablesManagerData

            ' Tabla Libro_Incidencias
            m_oTablesManagerData.AddTable(TABLA_LIBRO_INCIDENCIAS, 1)
            ' Columnas
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            ' Id_Incidencia is the only column flagged as primary key; the others are plain
            ' columns.
            oTablesManagerColumn.ColumnName = CAMPO_ID_INCIDENCIA
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            oTablesManagerColumn.IsPK = True
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_ID_EXPEDIENTE
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            ' The filter text restricts the fetch to this expediente. Example: with IdExpediente
            ' 57 the Id_Expediente filter is ' = 57'.
            oTablesManagerColumn.Filter = " = " & m_frmMeFormLibroDeIncidencias.IdExpediente
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_NUM_ORD_ANUAL
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_TITULO
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_FECHA_PRESENTACION
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_FECHA_APROBACION
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_AUTOR_PLAN_SEGURIDAD
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_COORDINADORSS
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_AUTORIDAD_LABORAL_RECEPTORA
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_DIRECCION_FACULTATIVA
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_CONSTRUCTOR
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_PROPIETARIO
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_FECHA
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_COLEGIO
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_DELEGACION
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_OFICINA_SUPERVISION
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)
            oTablesManagerColumn = New Generic.DataManager.TablesManagerColumn
            oTablesManagerColumn.ColumnName = CAMPO_IMPRESION
            oTablesManagerColumn.TableName = TABLA_LIBRO_INCIDENCIAS
            m_oTablesManagerData.AddColumn(oTablesManagerColumn)

            ' Sets the connected user as the manager's audit values, alongside the table and
            ' column setup above.
            m_oTablesManagerData.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oTablesManagerColumn = Nothing
        End Try

    End Sub

    ' Carga los datos del libro de incidencias en el DataSet m_dSetLibroIncidencias
    Private Sub CargarDataSetLibroIncidencias()

        Dim oTablesManagerServer As TablesManagerServer

        Try

            ' Fetches the expediente's books over the DBCentral connection with the table and
            ' column lists from ConfiguraTablesManagerData, which must have run first. A new
            ' DataSet replaces the old one, so a reload discards any previous rows.
            oTablesManagerServer = New TablesManagerServer
            m_dSetLibroIncidencias = New DataSet
            m_dSetLibroIncidencias.Tables.Add(oTablesManagerServer.GetTable("DBCentral", TABLA_LIBRO_INCIDENCIAS, m_oTablesManagerData.Tables, m_oTablesManagerData.TablesOnlyForFilter, m_oTablesManagerData.Columns, m_oTablesManagerData.ColumnsOnlyForFilter))
            ' The manager's dTable and the DataSet's table are then the same object, so rows
            ' edited in GuardarCambios or added in GuardarNuevaIncidencia are the rows SaveTable
            ' writes, and m_iNumRows counts them.
            m_oTablesManagerData.dTable = m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oTablesManagerServer = Nothing
        End Try

    End Sub

    ' Carga los controles con los datos de la fila dRow del DataTable Libro_Incidencias de m_dSetLibroIncidencias
    Private Sub CargarRowLibroIncidencias(ByVal dRow As DataRow)

        Try

            ' Clearing first makes a null column show blank instead of the previous book's value,
            ' because the null checks below skip the assignment.
            LimpiarControles()

            'WINDOWS FORMS
            m_iIdIncidencia = dRow.Item(CAMPO_ID_INCIDENCIA)
            ' Id_Incidencia and Num_Ord_Anual are read without a DBNull check; only the columns
            ' that follow are treated as optional.
            m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text = dRow.Item(CAMPO_NUM_ORD_ANUAL)
            If Not IsDBNull(dRow.Item(CAMPO_TITULO)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxTitulo.Text = dRow.Item(CAMPO_TITULO)
            ' A null date unchecks the picker; otherwise both statements after Else, joined by the
            ' colon, run, checking the picker and setting its value. The presentation and approval
            ' dates below follow the same pattern.
            If IsDBNull(dRow.Item(CAMPO_FECHA)) Then m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = False Else m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = True : m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value = CDate(dRow.Item(CAMPO_FECHA))
            If IsDBNull(dRow.Item(CAMPO_FECHA_PRESENTACION)) Then m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = False Else m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = True : m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Value = CDate(dRow.Item(CAMPO_FECHA_PRESENTACION))
            If IsDBNull(dRow.Item(CAMPO_FECHA_APROBACION)) Then m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = False Else m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = True : m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Value = CDate(dRow.Item(CAMPO_FECHA_APROBACION))
            If Not IsDBNull(dRow.Item(CAMPO_COLEGIO)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text = dRow.Item(CAMPO_COLEGIO)
            If Not IsDBNull(dRow.Item(CAMPO_DELEGACION)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text = dRow.Item(CAMPO_DELEGACION)
            If Not IsDBNull(dRow.Item(CAMPO_AUTOR_PLAN_SEGURIDAD)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text = dRow.Item(CAMPO_AUTOR_PLAN_SEGURIDAD)
            If Not IsDBNull(dRow.Item(CAMPO_COORDINADORSS)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSS.Text = dRow.Item(CAMPO_COORDINADORSS)
            If Not IsDBNull(dRow.Item(CAMPO_AUTORIDAD_LABORAL_RECEPTORA)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text = dRow.Item(CAMPO_AUTORIDAD_LABORAL_RECEPTORA)
            If Not IsDBNull(dRow.Item(CAMPO_DIRECCION_FACULTATIVA)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text = dRow.Item(CAMPO_DIRECCION_FACULTATIVA)
            If Not IsDBNull(dRow.Item(CAMPO_CONSTRUCTOR)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text = dRow.Item(CAMPO_CONSTRUCTOR)
            If Not IsDBNull(dRow.Item(CAMPO_PROPIETARIO)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxPropiedad.Text = dRow.Item(CAMPO_PROPIETARIO)
            If Not IsDBNull(dRow.Item(CAMPO_OFICINA_SUPERVISION)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text = dRow.Item(CAMPO_OFICINA_SUPERVISION)
            ' Impresion 1 checks the box, any other value unchecks it, and a null leaves it
            ' unchecked from LimpiarControles.
            If Not IsDBNull(dRow.Item(CAMPO_IMPRESION)) Then
                If dRow.Item(CAMPO_IMPRESION) = 1 Then
                    m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = True
                Else
                    m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = False
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ' Carga los datos con los nuevos valores de los controles en la fila actual del DataTable Libro_Incidencias de m_dSetLibroIncidencias
    Private Function GuardarCambios() As Boolean

        ' Writes every editable control back into the current row, empty text and unchecked
        ' pickers becoming DBNull, then saves with SaveTable on DBCentral. Id_Incidencia,
        ' Id_Expediente and Num_Ord_Anual are not written here, so they keep the values loaded
        ' from the database.
        Dim oDRow As DataRow
        Dim alErrores As ArrayList
        GuardarCambios = False

        Try

            ' The position is the 1-based m_iRowIndiceActual, so with book 3 shown this edits
            ' Rows(2).
            oDRow = m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows(m_iRowIndiceActual - 1)

            'WINDOWS FORMS
            If m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked Then oDRow.Item(CAMPO_FECHA) = m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value Else oDRow.Item(CAMPO_FECHA) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxTitulo.Text <> "" Then oDRow.Item(CAMPO_TITULO) = m_frmMeFormLibroDeIncidencias.WinTextBoxTitulo.Text Else oDRow.Item(CAMPO_TITULO) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked Then oDRow.Item(CAMPO_FECHA_PRESENTACION) = m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Value Else oDRow.Item(CAMPO_FECHA_PRESENTACION) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked Then oDRow.Item(CAMPO_FECHA_APROBACION) = m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Value Else oDRow.Item(CAMPO_FECHA_APROBACION) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text <> "" Then oDRow.Item(CAMPO_COLEGIO) = m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text Else oDRow.Item(CAMPO_COLEGIO) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text <> "" Then oDRow.Item(CAMPO_DELEGACION) = m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text Else oDRow.Item(CAMPO_DELEGACION) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text <> "" Then oDRow.Item(CAMPO_AUTOR_PLAN_SEGURIDAD) = m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text Else oDRow.Item(CAMPO_AUTOR_PLAN_SEGURIDAD) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSS.Text <> "" Then oDRow.Item(CAMPO_COORDINADORSS) = m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSS.Text Else oDRow.Item(CAMPO_COORDINADORSS) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text <> "" Then oDRow.Item(CAMPO_AUTORIDAD_LABORAL_RECEPTORA) = m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text Else oDRow.Item(CAMPO_AUTORIDAD_LABORAL_RECEPTORA) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text <> "" Then oDRow.Item(CAMPO_DIRECCION_FACULTATIVA) = m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text Else oDRow.Item(CAMPO_DIRECCION_FACULTATIVA) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text <> "" Then oDRow.Item(CAMPO_CONSTRUCTOR) = m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text Else oDRow.Item(CAMPO_CONSTRUCTOR) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxPropiedad.Text <> "" Then oDRow.Item(CAMPO_PROPIETARIO) = m_frmMeFormLibroDeIncidencias.WinTextBoxPropiedad.Text Else oDRow.Item(CAMPO_PROPIETARIO) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text <> "" Then oDRow.Item(CAMPO_OFICINA_SUPERVISION) = m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text Else oDRow.Item(CAMPO_OFICINA_SUPERVISION) = DBNull.Value
            ' The checkbox is stored as 1 or 0, matching the test in CargarRowLibroIncidencias.
            oDRow.Item(CAMPO_IMPRESION) = IIf(m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked, 1, 0)

            ' SaveTable returns a list of errors; an empty list is the only success case, and any
            ' entry leaves the function returning False.
            alErrores = m_oTablesManagerData.SaveTable("DBCentral")
            If alErrores.Count = 0 Then
                GuardarCambios = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ' Limpia los controles
    Private Sub LimpiarControles()

        Try

            ' Resets the form to a blank book: texts empty, the three date pickers unchecked and
            ' reset, Impreso unchecked. The situation, municipality and expediente labels are not
            ' touched, so they keep the expediente data.
            m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text = ""
            m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = False
            m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.ResetText()
            m_frmMeFormLibroDeIncidencias.WinTextBoxTitulo.Text = ""
            m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = False
            m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.ResetText()
            m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = False
            m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.ResetText()
            m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text = ""
            m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text = ""
            m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text = ""
            m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSS.Text = ""
            m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text = ""
            m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text = ""
            m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text = ""
            m_frmMeFormLibroDeIncidencias.WinTextBoxPropiedad.Text = ""
            m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text = ""
            m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ' Prepara los controles para crear un nuevo Libro de Incidencias
    Private Sub NuevaIncidencia()

        Try

            ' Clearing comes first so the server number and the defaults filled in afterwards are
            ' not wiped.
            LimpiarControles()
            ' Fetches a number to display and the new Id_Incidencia; GuardarNuevaIncidencia asks
            ' the server for the number again when the book is saved.
            NuevoNumeroOrdenAnual()

            m_bNuevaIncidencia = True

            ' ModoEdicion runs before the defaults are written; because Impreso was just cleared,
            ' it leaves the Fecha picker editable and checks it.
            ModoEdicion()
            AñadirCamposPorDefecto()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    'Asigna los campos por defecto al crear un nuevo libro de incidencias
    Private Sub AñadirCamposPorDefecto()

        Dim sTextoPropiedad As String
        Dim I As Integer
        Dim sPrimerTitular As String

        Try

            ' Propietario is prefilled only when encargantes exist; with none it stays empty after
            ' LimpiarControles. Names are joined with ' - ': rows A, B and C give 'A - B - C'.
            If m_dTableNuevosEncargantes IsNot Nothing Then

                If m_dTableNuevosEncargantes.Rows.Count > 0 Then

                    sTextoPropiedad = ""
                    For I = 0 To m_dTableNuevosEncargantes.Rows.Count - 1
                        If I > 0 Then sTextoPropiedad = sTextoPropiedad & " - " & m_dTableNuevosEncargantes.Rows(I).Item("nombre") Else sTextoPropiedad = sTextoPropiedad & m_dTableNuevosEncargantes.Rows(I).Item("nombre")
                    Next

                    m_frmMeFormLibroDeIncidencias.WinTextBoxPropiedad.Text = sTextoPropiedad

                End If

            End If

            ' The title comes from the constructor, the delegation and colegio names from
            ' CargarColegioDelegacion; a name not found there was never assigned.
            m_frmMeFormLibroDeIncidencias.WinTextBoxTitulo.Text = m_sNuevoTitulo
            m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text = m_sDelegacion
            m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text = m_sColegio

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ' Crea un nuevo Libro de Incidencias en el DataSet m_dSetLibroIncidencias y lo guarda
    Private Function GuardarNuevaIncidencia() As Boolean

        ' Inserts the controls as a new Libro_Incidencias row for the form's expediente and saves
        ' it. On success it raises the navigator's MaxRecord and m_iNumRows to the new count,
        ' which WinButtonGuardar_Click then uses as the new row's 1-based index.
        Dim oDRow As DataRow
        Dim alErrores As ArrayList
        GuardarNuevaIncidencia = False

        Try
            'Crear nuevo numero oficial
            NuevoNumeroAnual()

            ' The annual number was just replaced by NuevoNumeroAnual, so the number saved is the
            ' one the server gives at save time, not the one displayed when creation began.
            oDRow = m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).NewRow
            ' Id_Incidencia is the value taken from the server in NuevoNumeroOrdenAnual when the
            ' new book was started.
            oDRow.Item(CAMPO_ID_INCIDENCIA) = m_iIdIncidencia
            oDRow.Item(CAMPO_ID_EXPEDIENTE) = m_frmMeFormLibroDeIncidencias.IdExpediente

            ' CInt expects the textbox to hold a whole number, which NuevoNumeroAnual has just
            ' written.
            oDRow.Item(CAMPO_NUM_ORD_ANUAL) = CInt(m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text)

            If m_frmMeFormLibroDeIncidencias.WinTextBoxTitulo.Text <> "" Then oDRow.Item(CAMPO_TITULO) = m_frmMeFormLibroDeIncidencias.WinTextBoxTitulo.Text Else oDRow.Item(CAMPO_TITULO) = DBNull.Value

            If m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked Then oDRow.Item(CAMPO_FECHA_PRESENTACION) = m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Value Else oDRow.Item(CAMPO_FECHA_PRESENTACION) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked Then oDRow.Item(CAMPO_FECHA_APROBACION) = m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Value Else oDRow.Item(CAMPO_FECHA_APROBACION) = DBNull.Value

            If m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text <> "" Then oDRow.Item(CAMPO_AUTOR_PLAN_SEGURIDAD) = m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text Else oDRow.Item(CAMPO_AUTOR_PLAN_SEGURIDAD) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSS.Text <> "" Then oDRow.Item(CAMPO_COORDINADORSS) = m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSS.Text Else oDRow.Item(CAMPO_COORDINADORSS) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text <> "" Then oDRow.Item(CAMPO_AUTORIDAD_LABORAL_RECEPTORA) = m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text Else oDRow.Item(CAMPO_AUTORIDAD_LABORAL_RECEPTORA) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text <> "" Then oDRow.Item(CAMPO_DIRECCION_FACULTATIVA) = m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text Else oDRow.Item(CAMPO_DIRECCION_FACULTATIVA) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text <> "" Then oDRow.Item(CAMPO_CONSTRUCTOR) = m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text Else oDRow.Item(CAMPO_CONSTRUCTOR) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxPropiedad.Text <> "" Then oDRow.Item(CAMPO_PROPIETARIO) = m_frmMeFormLibroDeIncidencias.WinTextBoxPropiedad.Text Else oDRow.Item(CAMPO_PROPIETARIO) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked Then oDRow.Item(CAMPO_FECHA) = m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value Else oDRow.Item(CAMPO_FECHA) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text <> "" Then oDRow.Item(CAMPO_COLEGIO) = m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text Else oDRow.Item(CAMPO_COLEGIO) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text <> "" Then oDRow.Item(CAMPO_DELEGACION) = m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text Else oDRow.Item(CAMPO_DELEGACION) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text <> "" Then oDRow.Item(CAMPO_OFICINA_SUPERVISION) = m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text Else oDRow.Item(CAMPO_OFICINA_SUPERVISION) = DBNull.Value
            If m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked Then oDRow.Item(CAMPO_IMPRESION) = 1 Else oDRow.Item(CAMPO_IMPRESION) = 0
            ' Added through the manager's dTable, the same table as in m_dSetLibroIncidencias, so
            ' the row is appended at the end and counted below.
            m_oTablesManagerData.dTable.Rows.Add(oDRow)
            alErrores = New ArrayList
            alErrores = m_oTablesManagerData.SaveTable("DBCentral")
            If alErrores.Count = 0 Then
                ' Navigator and cached count move together: with 3 books before, both become 4.
                m_frmMeFormLibroDeIncidencias.RecordNavigationControlIncidencias.MaxRecord = m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows.Count
                m_iNumRows = m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows.Count
                GuardarNuevaIncidencia = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ' Le asigna el nuevo numero de orden anual al libro de incidencias
    Private Sub NuevoNumeroOrdenAnual()

        Dim oExpedientes As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            ' Asks the server-side Expediente helper for the next annual number, shown in the
            ' textbox, and for a new Id_Incidencia kept in m_iIdIncidencia; used when a new book
            ' is started.
            oExpedientes = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
            m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text = oExpedientes.ObtenerNumOrdAnualLincidencias.ToString()
            m_iIdIncidencia = oExpedientes.ObtenerIdIncidencia()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpedientes = Nothing
        End Try

    End Sub

    'Solo le asigna el num de orden anual para poder guardar si se deja en blanco
    Private Sub NuevoNumeroAnual()

        Dim oExpedientes As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

        Try
            ' Like NuevoNumeroOrdenAnual but fetches only the annual number, leaving
            ' m_iIdIncidencia untouched; used before inserting a book and when Imprimir replaces a
            ' negative number.
            oExpedientes = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
            m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text = oExpedientes.ObtenerNumOrdAnualLincidencias.ToString()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpedientes = Nothing
        End Try

    End Sub

    ' Carga la imagen y los datos a imprimir en el objeto m_oContenidoImprimible
    Private Sub LeerContenidoImprimible()

        Try

            ' A new ContenidoImprimible is built on every call, so nothing from an earlier print
            ' carries over.
            m_oContenidoImprimible = New SolteVan.EvlaRex.InformesEImpresion.ContenidoImprimible()

            ' The logo bitmap comes from the resource pool under the IMAGEN_LOGO_TORTAFEN key.
            m_oContenidoImprimible.Imagen = ResourcesPool.GetBitmap(IMAGEN_LOGO_TORTAFEN)

            With m_oContenidoImprimible
                ' Each AñadirLinea call takes the table name, a whole number, a label from
                ' resources, a value and a second number. Entries sharing the first number (6, 12
                ' and 14) differ in the second: 0 with 42, or 0 with 24.
                .dInterlineado = 1.8
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 0, ResourcesPool.GetString("TextObra"), m_frmMeFormLibroDeIncidencias.WinTextBoxTitulo.Text, 0)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 2, ResourcesPool.GetString("TextSituacionEtiquetasExpediente"), m_frmMeFormLibroDeIncidencias.WinLabelSituacionDato.Text, 0)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 3, ResourcesPool.GetString("TextMunicipio"), m_frmMeFormLibroDeIncidencias.WinLabelMunicipioDato.Text, 0)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 4, ResourcesPool.GetString("TextAutorPlanSeguridad"), m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text, 0)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 5, ResourcesPool.GetString("TextCoordinadorSS"), m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSS.Text, 0)
                ' An unchecked date prints its label with an empty value, so the label still
                ' appears.
                If m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked Then .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 6, ResourcesPool.GetString("TextFechaPresentacion"), m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Text, 0) Else .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 6, ResourcesPool.GetString("TextFechaPresentacion"), "", 0)
                If m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked Then .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 6, ResourcesPool.GetString("TextFechaAprobacion"), m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Text, 42) Else .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 6, ResourcesPool.GetString("TextFechaAprobacion"), "", 42)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 7, ResourcesPool.GetString("TextAutoridadLaboral"), m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text, 0)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 8, ResourcesPool.GetString("TextDireccionFacultativa"), m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text, 0)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 10, ResourcesPool.GetString("TextConstructor"), m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text, 0)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 11, ResourcesPool.GetString("TextPropietario"), m_frmMeFormLibroDeIncidencias.WinTextBoxPropiedad.Text, 0)
                ' Printed as the Fecha picker's year, a slash and the textbox number; Value.Year
                ' is read whether or not the picker is checked.
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 12, ResourcesPool.GetString("TextNumeroLibroIncidencias"), m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value.Year & "/" & m_frmMeFormLibroDeIncidencias.WinTextBoxNumero.Text, 0)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 12, ResourcesPool.GetString("TextExpediente") & ":", m_frmMeFormLibroDeIncidencias.CodigoExpediente, 42)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 13, ResourcesPool.GetString("TextColegioProfesional"), m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text, 0)
                If m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked Then .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 14, ResourcesPool.GetString("TextFechaLibro"), m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Text, 0) Else .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 14, ResourcesPool.GetString("TextFechaLibro"), "", 0)
                ' The delegation name is passed as the label, with an empty value.
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 14, m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text, "", 24)
                .AñadirLinea(TABLA_LIBRO_INCIDENCIAS, 15, ResourcesPool.GetString("TextOficinaSupervision"), m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text, 0)
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reads from the client cache the rows with id_entidad 0 and with the user's delegation id;
    ''' the row with 0 gives m_sColegio and the other gives m_sDelegacion. Example: with
    ''' CodigoDelegacion 5 the filter is 'id_entidad=0 or id_entidad=5'.
    ''' </summary>
    Private Sub CargarColegioDelegacion()

        Dim dSet As DataSet
        Dim oBDCache As CacheBDCliente

        Try

            dSet = New DataSet
            oBDCache = New CacheBDCliente

            oBDCache.DameTabla(dSet, "Datos_Entidades_Organismos", "id_entidad=" & 0 & " or id_entidad=" & EstadoDeUsuario.CodigoDelegacion)

            If dSet.Tables("Datos_Entidades_Organismos").Rows.Count > 0 Then

                For i As Integer = 0 To dSet.Tables("Datos_Entidades_Organismos").Rows.Count - 1
                    ' The id 0 test comes first, so if CodigoDelegacion were 0 its row would set
                    ' only m_sColegio. A row that is not returned leaves its field unset.
                    If dSet.Tables("Datos_Entidades_Organismos").Rows(i).Item("id_entidad") = 0 Then
                        m_sColegio = dSet.Tables("Datos_Entidades_Organismos").Rows(i).Item("nombre")
                    ElseIf dSet.Tables("Datos_Entidades_Organismos").Rows(i).Item("id_entidad") = EstadoDeUsuario.CodigoDelegacion Then
                        m_sDelegacion = dSet.Tables("Datos_Entidades_Organismos").Rows(i).Item("nombre")
                    End If

                Next

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

            dSet = Nothing
            oBDCache = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Fills the situation, municipality and expediente labels. One trailing comma is dropped from
    ''' the trimmed situation: 'X, Y,' becomes 'X, Y'. Without a trailing comma the string is kept
    ''' as given, untrimmed.
    ''' </summary>
    Private Sub CargarDatosExpediente()

        Try

            If m_sSituacion.Trim.Length > 0 AndAlso m_sSituacion.Trim.Substring(m_sSituacion.Trim.Length - 1, 1) = "," Then
                m_sSituacion = m_sSituacion.Trim.Substring(0, m_sSituacion.Trim.Length - 1)
            End If

            m_frmMeFormLibroDeIncidencias.WinLabelSituacionDato.Text = m_sSituacion
            m_frmMeFormLibroDeIncidencias.WinLabelMunicipioDato.Text = m_sMunicipio
            m_frmMeFormLibroDeIncidencias.WinLabelExpedienteDato.Text = m_frmMeFormLibroDeIncidencias.CodigoExpediente

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Restores the three data labels from the stored situation and municipality and the form's
    ''' expediente code; the trailing comma was already removed from m_sSituacion in
    ''' CargarDatosExpediente, so it is not checked again.
    ''' </summary>
    Friend Sub ChangeLanguage()

        Try

            m_frmMeFormLibroDeIncidencias.WinLabelSituacionDato.Text = m_sSituacion
            m_frmMeFormLibroDeIncidencias.WinLabelMunicipioDato.Text = m_sMunicipio
            m_frmMeFormLibroDeIncidencias.WinLabelExpedienteDato.Text = m_frmMeFormLibroDeIncidencias.CodigoExpediente

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ' Pone los controles en modo solo lectura (consulta)
    Private Sub ModoConsulta()

        Try

            With m_frmMeFormLibroDeIncidencias

                ' WINDOWS FORMS
                .SuspendLayout()

                ' Read-only state for browsing: the whole form goes to View mode, Impreso is
                ' disabled as well, and save and cancel are turned off.
                .ChangeDisplayMode(DisplayModes.View)
                .checkBoxImpreso.ChangeDisplayMode(DisplayModes.View)
                .checkBoxImpreso.Enabled = False
                .ResumeLayout()

                .WinButtonGuardar.Enabled = False
                .WinButtonCancelar.Enabled = False

                ' With rows, menu items 0 and 1 are enabled; with no rows all three items are
                ' disabled.
                If m_iNumRows > 0 Then
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(1).Enabled = True
                    ' Item 2 is enabled outside TORNERA, or for a negative id. When
                    ' neither holds, it keeps whatever state it had before.
                    If (m_iIdIncidencia < 0) Or Not ComponentesDeServidor.Constantes.TORNERA Then
                        CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(2).Enabled = True
                    End If
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(0).Enabled = True
                Else
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(1).Enabled = False
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(2).Enabled = False
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(0).Enabled = False
                End If

                ' Under TORNERA, item 1 stays disabled even when rows exist.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(1).Enabled = False
                End If

                ' WINDOWS FORMS

                .WinButtonGuardar.Enabled = False
                .WinButtonCancelar.Enabled = False
                ' The navigator is re-enabled after ModoEdicion disabled it;
                ' ControlesModoConsultaDelegacion clears AllowAddNew again when delegation
                ' permission is missing.
                .RecordNavigationControlIncidencias.Enabled = True
                .RecordNavigationControlIncidencias.AllowAddNew = True

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ' Pone los controles en modo Edicion
    Private Sub ModoEdicion()

        Try

            ' Edit state: all three menu items are disabled, the form goes to Edit mode and the
            ' navigator is disabled, so the user must save or cancel before moving to another
            ' book.
            With m_frmMeFormLibroDeIncidencias

                ' WINDOWS FORMS
                .SuspendLayout()
                ' CONTEXT MENU
                CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(0).Enabled = False
                CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(1).Enabled = False
                CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(2).Enabled = False
                ' WINDOWS FORMS
                .ChangeDisplayMode(DisplayModes.Edit)
                ' Impreso can be changed only outside TORNERA; under TORNERA it stays disabled as
                ' ModoConsulta left it.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    .checkBoxImpreso.Enabled = True
                End If

                If ComponentesDeServidor.Constantes.TORNERA Then
                    CType(.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(EDITAR_INDEX).Item(1).Enabled = False
                End If

                ' A printed book keeps its Fecha read-only while the other fields are editable; an
                ' unprinted or new book can change the date, which ComprobarCambioAnoEnFecha then
                ' checks on save.
                If .checkBoxImpreso.Checked Then
                    .WinDateTimePickerFecha.ChangeDisplayMode(DisplayModes.View)
                Else
                    .WinDateTimePickerFecha.ChangeDisplayMode(DisplayModes.Edit)
                End If

                .RecordNavigationControlIncidencias.Enabled = False

                ' WINDOWS FORMS
                .ResumeLayout()
                ' BOTONES GUARDAR Y CANCELAR
                .WinDateTimePickerFecha.Checked = True
                ' The Fecha picker is checked just before, so the date check in
                ' WinButtonGuardar_Click passes unless the user unchecks it.
                .WinButtonGuardar.Enabled = True
                .WinButtonCancelar.Enabled = True

            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Applies the read-only delegation restrictions when the user lacks edit permission for the
    ''' delegation of this expediente; it is called after ModoConsulta in load and navigation, so
    ''' its settings win.
    ''' </summary>
    Private Sub PermisosDelegacion()

        Try

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' The delegation is identified by the first two characters of
                ' CodigoArchivoExpediente. Under TORNERA no restriction is applied.
                If Not Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_frmMeFormLibroDeIncidencias.CodigoArchivoExpediente.Substring(0, 2)) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    'Si se cambia el año de la fecha da opcion a cancelar
    Private Function ComprobarCambioAnoEnFecha() As Boolean

        Try

            Dim bGuardadoOk As Boolean = True

            With m_frmMeFormLibroDeIncidencias

                ' With no table or no rows there is nothing to compare, so the first book of an
                ' expediente always passes.
                If Not m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS) Is Nothing AndAlso m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows.Count > 0 Then

                    ' Only the year is compared. Example: stored year Y and picker year Y+1 give
                    ' False; the same year with another day or month gives True. The message only
                    ' informs, and the caller then skips the save.
                    If Not .WinDateTimePickerFecha.Value.Year = CDate(m_dSetLibroIncidencias.Tables(TABLA_LIBRO_INCIDENCIAS).Rows(m_iRowIndiceActual - 1).Item(CAMPO_FECHA)).Year Then
                        bGuardadoOk = False
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCambioFechaExpedicionLibro"))
                    End If

                End If

            End With

            Return bGuardadoOk

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Function

#End Region

#End Region

End Class
