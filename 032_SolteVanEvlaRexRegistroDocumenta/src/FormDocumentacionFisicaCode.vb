' Drives a form that lists the physical documentation rows returned for m_iIdExpediente and
' m_iIdDocumento, and lets the user add, modify, delete and attach PDF files to them.
' FormDocumentacionFisicaCode_Load calls GetDatos to fetch the delegation list and the
' documentation and file tables, then RellenarDatos to bind them, and then picks a state from
' EstadosForm. ActivarControles turns that state into control visibility and button texts, and in
' the editing states it also refills the detail panel. Button handlers change m_iEstadoForm and
' call ActivarControles again, so the state field and the grid's selected row are the shared state
' most methods read. Files picked for a new record are only staged in m_oRutasArchivosSubir and
' sent on Aceptar, while in modification they are uploaded at once.
Option Strict Off
Option Explicit On

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports System.IO
Imports Generic.ServiceComponents.Client
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor

''' <summary>
''' Works on the controls of the FormDocumentacionFisica passed to the constructor.
''' FormDocumentacionFisicaCode_Load must run before any handler, because the handlers rely on
''' m_dSetDatos, m_dSetTipos and the paths that GetRutas builds.
''' </summary>
Public Class FormDocumentacionFisicaCode
    '**************************************************************
    '						Variables privadas
    '**************************************************************
    Private Enum EstadosForm
        ''' <summary>
        ''' Grid-only browsing, reached when m_iIdDocumento is -1. New and Delete are disabled, and
        ''' Editar is relabelled as a consult button that leads to EdicionConsulta.
        ''' </summary>
        Consulta
        ''' <summary>
        ''' Grid browsing when a document id was given. New, Editar and Delete are all enabled, and
        ''' Editar leads to EdicionModificacion.
        ''' </summary>
        ConsultaEdicion
        ''' <summary>
        ''' The detail panel is open for a new record. Attached files are only staged locally until
        ''' Aceptar inserts the record.
        ''' </summary>
        EdicionNuevo
        ''' <summary>
        ''' The detail panel is open on the selected grid row with editable inputs. Picked files are
        ''' uploaded and registered immediately.
        ''' </summary>
        EdicionModificacion
        ''' <summary>
        ''' The detail panel is open on the selected grid row with every input disabled, so only
        ''' Cancelar can leave the state.
        ''' </summary>
        EdicionConsulta
    End Enum
    ''' <summary>
    ''' True only while RellenarDatosEdicion sets check states in code. It is Friend, so the form
    ''' can read it while those changes fire.
    ''' </summary>
    Friend m_bCargandoDatos As Boolean
    Private m_frm As FormDocumentacionFisica
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' A value of -1 puts the form in Consulta mode. It also makes GetRutas and CargarListArchivos
    ''' take the document id from the grid's "Doc" column instead.
    ''' </summary>
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' A value of -1 makes RellenarCheckListTiposDocumentacion read Id_Tipo_Documento_Titulo from
    ''' the selected grid row instead.
    ''' </summary>
    Private m_iIdTipoDocumentoTitulo As Integer

    ''' <summary>
    ''' Replaced on every GetDatos call. Its "Documentacion" table feeds the grid and its "Archivos"
    ''' table is filtered by CargarListArchivos.
    ''' </summary>
    Private m_dSetDatos As DataSet
    ''' <summary>
    ''' GetDatos puts "Delegaciones" here, and RellenarCheckListTiposDocumentacion replaces
    ''' "TiposDocumentacion" each time it runs, in the same DataSet.
    ''' </summary>
    Private m_dSetTipos As DataSet
    Private m_iEstadoForm As EstadosForm

    Private m_sRutaDocumentacionRelativa As String
    Private m_sRutaDocumentacionServidor As String
    Private m_sRutaDocumentacionBaseServidor As String
    Private m_sRutaDocumentacionBaseCliente As String
    Private m_sRutaDocumentacionCliente As String
    Private m_sCodigoExpediente As String

    ''' <summary>
    ''' Index of the grid row shown in the detail panel, or -1 in the other states. After a reload
    ''' rebinds the grid, this index is used to select the same row again.
    ''' </summary>
    Private m_iFilaSeleccionada As Integer
    ''' <summary>
    ''' Full local paths of PDFs staged while in EdicionNuevo. A fresh list is created each time
    ''' that state is entered, and it is cleared on Aceptar and on Cancelar.
    ''' </summary>
    Private m_oRutasArchivosSubir As ArrayList


    ''' <summary>
    ''' Each key's position in this array becomes its image index in ImageListIconos.
    ''' CargarListArchivos gives every file item index 0.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = {"imgIconoFichero"}
    ''' <summary>
    ''' Form height for the browsing states, in which grpDatosDocumentacion is hidden.
    ''' </summary>
    Private Const HEIGHT_FORM As Integer = 300
    ''' <summary>
    ''' Form height for the three editing states, in which grpDatosDocumentacion is shown.
    ''' </summary>
    Private Const HEIGHT_FORM_EDIT As Integer = 630

    ''' <summary>
    ''' Only stores the ids and the form reference. Nothing is loaded until
    ''' FormDocumentacionFisicaCode_Load runs.
    ''' </summary>
    Public Sub New(ByRef frmFormDocumentacionFisica As FormDocumentacionFisica, ByVal iIdExpediente As Integer, _
    ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer, ByVal sCodigoExpediente As String)

        Try
            '
            ' Default constructor.
            '
            '
            m_frm = frmFormDocumentacionFisica
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
            m_sCodigoExpediente = sCodigoExpediente

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. The image list is built before any list view uses it, GetDatos fills the
    ''' DataSets that RellenarDatos binds, and the state is set before ActivarControles reads it.
    ''' </summary>
    Friend Sub FormDocumentacionFisicaCode_Load()
        Try
            m_bCargandoDatos = False
            InicializarImageList()

            ' Mostramos los datos
            GetDatos()
            RellenarDatos()

            ' Modo de operación del formulario
            If m_iIdDocumento <> -1 Then
                m_iEstadoForm = EstadosForm.ConsultaEdicion
            Else
                m_iEstadoForm = EstadosForm.Consulta
            End If

            ' Activamos los controles correspondientes al modo de operación
            ActivarControles()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads both DataSets from scratch. Because each call starts a new DataSet, the column
    ''' renaming in RellenarDatos always finds the original column names.
    ''' </summary>
    Private Sub GetDatos()
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim oCache As CacheBDCliente
        Try
            'Datos generales de cabecera
            oCache = New CacheBDCliente()
            Me.m_dSetTipos = New DataSet()
            ' The "Delegaciones" table is bound to cmbDelegacion and searched by
            ' RellenarDatosEdicionNueva for the user's delegation.
            oCache.DameTablaSelect(m_dSetTipos, "Delegaciones", sQueryIdDelegacionesFisicasNombreLargo)

            'Datos tramitados
            oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Me.m_dSetDatos = New DataSet
            ' The DataSet created on the line above is replaced by the one returned here. The call
            ' passes -1 as its third argument and the current UI language.
            m_dSetDatos = oDocumento.GetDocumentacionTramitadaFisica(m_iIdExpediente, m_iIdDocumento, -1, ResourcesPool.ActualLanguage)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only drops the local references.
            If oDocumento IsNot Nothing Then oDocumento = Nothing
            If oCache IsNot Nothing Then oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Expects a DataSet just loaded by GetDatos. If the "Documentacion" table is absent the grid
    ''' is left as it is, but the delegation combo is still bound.
    ''' </summary>
    Private Sub RellenarDatos()
        Try
            If Me.m_dSetDatos IsNot Nothing AndAlso Me.m_dSetDatos.Tables("Documentacion") IsNot Nothing Then

                ' The columns are renamed to localized captions, so RellenarDatosEdicion must read
                ' these two cells by the same resource strings. Calling this method twice on one
                ' DataSet would fail, because "Fecha_Entrada" no longer exists after the first
                ' rename.
                m_dSetDatos.Tables("Documentacion").Columns("Fecha_Entrada").ColumnName = ResourcesPool.GetString("TextColumnFecha_Entrada")
                m_dSetDatos.Tables("Documentacion").Columns("Observaciones").ColumnName = ResourcesPool.GetString("TextColumnObservacionesDocumentacion")

                'Enlace datos
                Me.m_frm.GridDocumentacion.DataSource = Me.m_dSetDatos.Tables("Documentacion")
                'Anchos y visibilidad de columnas
                m_frm.GridDocumentacion.Columns(ResourcesPool.GetString("TextColumnObservacionesDocumentacion")).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                ' Fixed widths for the visible columns. The observations column, set to Fill
                ' above, takes the remaining width.
                Me.m_frm.GridDocumentacion.Columns("Doc").Width = 32
                Me.m_frm.GridDocumentacion.Columns("Exp").Width = 70
                Me.m_frm.GridDocumentacion.Columns("Delegacion").Width = 100
                Me.m_frm.GridDocumentacion.Columns("Documentacion").Width = 130
                ' Hidden columns still carry values that other methods read through
                ' SelectedRows(0).Cells, such as Id_Documentacion_Fisica for delete and update,
                ' and Id_Delegacion, Id_Documentacion and Id_Tipo_Documento_Titulo for the detail
                ' panel.
                Me.m_frm.GridDocumentacion.Columns("Id_Documentacion_Fisica").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Id_Expediente").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Id_Documentacion").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Id_Delegacion").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Id_Tipo_Documento_Titulo").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Id_Grupo_Documental").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Id_Tipo_Sello").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Epigrafe").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Titulo_Certificado").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Fecha_Visado").Visible = False
                Me.m_frm.GridDocumentacion.Columns("Mostrar_En_Certificado").Visible = False

                ' Alternating row colours.
                Me.m_frm.GridDocumentacion.RowsDefaultCellStyle.BackColor = Color.White
                Me.m_frm.GridDocumentacion.AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            End If
            ' Runs even when the documentation table is missing, so the combo always has the
            ' delegation list.
            RellenarComboDelegaciones()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The single place that maps m_iEstadoForm to the UI. The three editing states also reload the
    ''' detail panel and file list, so handlers call this after an upload or delete to refresh what
    ''' is shown.
    ''' </summary>
    Private Sub ActivarControles()

        Try

            Select Case m_iEstadoForm
                ' Browsing without a document id.
                Case EstadosForm.Consulta
                    'Formulario
                    Me.m_frm.Height = HEIGHT_FORM

                    'Datos documentacion
                    Me.m_frm.grpDatosDocumentacion.Visible = False

                    'GridDocumentacion
                    Me.m_frm.GridDocumentacion.Enabled = True

                    'Botones
                    Me.m_frm.btnNuevo.Enabled = False
                    Me.m_frm.btnEditar.Enabled = True
                    Me.m_frm.btnEliminar.Enabled = False
                    Me.m_frm.btnAceptar.Enabled = False
                    Me.m_frm.btnCancelar.Enabled = True

                    'Textos botones
                    Me.m_frm.btnEditar.Text = ResourcesPool.GetString("TextConsultar")
                    Me.m_frm.btnAceptar.Text = ResourcesPool.GetString("TextAceptar")
                    Me.m_frm.btnCancelar.Text = ResourcesPool.GetString("TextSalir")

                    'Otros
                    Me.m_frm.chkListTiposDocumentacion.ClearSelected()
                    ' No row is open in the detail panel in this state.
                    Me.m_iFilaSeleccionada = -1

                ' Browsing with a document id. Only the Editar button text differs from Consulta,
                ' apart from New and Delete being enabled.
                Case EstadosForm.ConsultaEdicion
                    'Formulario
                    Me.m_frm.Height = HEIGHT_FORM

                    'Datos documentacion
                    Me.m_frm.grpDatosDocumentacion.Visible = False

                    'GridDocumentacion
                    Me.m_frm.GridDocumentacion.Enabled = True

                    'Botones
                    Me.m_frm.btnNuevo.Enabled = True
                    Me.m_frm.btnEditar.Enabled = True
                    Me.m_frm.btnEliminar.Enabled = True
                    Me.m_frm.btnAceptar.Enabled = False
                    Me.m_frm.btnCancelar.Enabled = True

                    'Textos botones
                    Me.m_frm.btnEditar.Text = ResourcesPool.GetString("TextEditar")
                    Me.m_frm.btnAceptar.Text = ResourcesPool.GetString("TextAceptar")
                    Me.m_frm.btnCancelar.Text = ResourcesPool.GetString("TextSalir")

                    'Otros
                    Me.m_frm.chkListTiposDocumentacion.ClearSelected()
                    Me.m_iFilaSeleccionada = -1

                ' A new record: the grid is locked so the selection cannot change while the panel
                ' is open.
                Case EstadosForm.EdicionNuevo
                    'Formulario
                    Me.m_frm.Height = HEIGHT_FORM_EDIT

                    'Datos documentacion
                    Me.m_frm.grpDatosDocumentacion.Visible = True

                    'GridDocumentacion
                    Me.m_frm.GridDocumentacion.Enabled = False

                    'Botones
                    Me.m_frm.btnNuevo.Enabled = False
                    Me.m_frm.btnEditar.Enabled = False
                    Me.m_frm.btnEliminar.Enabled = False
                    Me.m_frm.btnAceptar.Enabled = True
                    Me.m_frm.btnCancelar.Enabled = True

                    'CheckListBox
                    Me.m_frm.chkListTiposDocumentacion.CheckOnClick = True

                    'Controles
                    Me.m_frm.dtpFechaEntrada.Enabled = True
                    Me.m_frm.cmbDelegacion.Enabled = True
                    Me.m_frm.txtObservaciones.ReadOnly = False


                    Me.m_frm.btnArchivo.Enabled = True
                    Me.m_frm.btnEliminarArchivo.Enabled = True

                    'Textos botones
                    Me.m_frm.btnEditar.Text = ResourcesPool.GetString("TextEditar")
                    Me.m_frm.btnAceptar.Text = ResourcesPool.GetString("TextAniadir")
                    Me.m_frm.btnCancelar.Text = ResourcesPool.GetString("TextCancelar")
                    ' Discards any paths staged in an earlier visit to this state.
                    Me.m_oRutasArchivosSubir = New ArrayList()

                    'Otros
                    Me.m_iFilaSeleccionada = -1

                    'Rellenamos los datos con los valores por defecto para un nuevo registro
                    RellenarDatosEdicionNueva()

                ' Needs a selected grid row, because SelectedRows(0) is read below. btnEditar only
                ' switches here when exactly one row is selected.
                Case EstadosForm.EdicionModificacion
                    'Formulario
                    Me.m_frm.Height = HEIGHT_FORM_EDIT

                    'Datos documentacion
                    Me.m_frm.grpDatosDocumentacion.Visible = True

                    'GridDocumentacion
                    Me.m_frm.GridDocumentacion.Enabled = False

                    'Botones
                    Me.m_frm.btnNuevo.Enabled = False
                    Me.m_frm.btnEditar.Enabled = False
                    Me.m_frm.btnEliminar.Enabled = False
                    Me.m_frm.btnAceptar.Enabled = True
                    Me.m_frm.btnCancelar.Enabled = True


                    'CheckListBox
                    Me.m_frm.chkListTiposDocumentacion.CheckOnClick = True

                    'Controles
                    Me.m_frm.dtpFechaEntrada.Enabled = True
                    Me.m_frm.cmbDelegacion.Enabled = True
                    Me.m_frm.txtObservaciones.ReadOnly = False

                    Me.m_frm.btnArchivo.Enabled = True
                    Me.m_frm.btnEliminarArchivo.Enabled = True

                    'Botones
                    Me.m_frm.btnEditar.Text = ResourcesPool.GetString("TextEditar")
                    Me.m_frm.btnAceptar.Text = ResourcesPool.GetString("TextAceptar")
                    Me.m_frm.btnCancelar.Text = ResourcesPool.GetString("TextCancelar")

                    'Otros
                    Me.m_iFilaSeleccionada = Me.m_frm.GridDocumentacion.SelectedRows(0).Index

                    'Rellenamos los datos con la fila seleccionada
                    RellenarDatosEdicion()

                ' Same layout and selected-row requirement as EdicionModificacion, but with every
                ' input and file button disabled and CheckOnClick off.
                Case EstadosForm.EdicionConsulta
                    'Formulario
                    Me.m_frm.Height = HEIGHT_FORM_EDIT

                    'Datos documentacion
                    Me.m_frm.grpDatosDocumentacion.Visible = True

                    'GridDocumentacion
                    Me.m_frm.GridDocumentacion.Enabled = False

                    'Botones
                    Me.m_frm.btnNuevo.Enabled = False
                    Me.m_frm.btnEditar.Enabled = False
                    Me.m_frm.btnEliminar.Enabled = False
                    Me.m_frm.btnAceptar.Enabled = False
                    Me.m_frm.btnCancelar.Enabled = True

                    'CheckListBox
                    Me.m_frm.chkListTiposDocumentacion.CheckOnClick = False

                    'Controles
                    Me.m_frm.dtpFechaEntrada.Enabled = False
                    Me.m_frm.cmbDelegacion.Enabled = False
                    Me.m_frm.txtObservaciones.ReadOnly = True
                    Me.m_frm.btnArchivo.Enabled = False
                    Me.m_frm.btnEliminarArchivo.Enabled = False

                    'Textos botones
                    Me.m_frm.btnEditar.Text = ResourcesPool.GetString("TextConsultar")
                    Me.m_frm.btnAceptar.Text = ResourcesPool.GetString("TextAceptar")
                    Me.m_frm.btnCancelar.Text = ResourcesPool.GetString("TextCancelar")

                    'Otros
                    Me.m_iFilaSeleccionada = Me.m_frm.GridDocumentacion.SelectedRows(0).Index

                    'Rellenamos los datos con la fila seleccionada
                    RellenarDatosEdicion()
            End Select

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the documentation types for a document title type and shows, in tree order, only
    ''' those that allow file attachments. Each item is a DataRowView that carries Id_Documentacion
    ''' and Nombre.
    ''' </summary>
    Private Sub RellenarCheckListTiposDocumentacion()
        Dim iIdTipoDocumentoTitulo As Integer
        Dim dRowTipoDocumento As DataRow
        Dim dRowTipoDocumento2 As DataRow

        Dim dTableTiposDoc As DataTable

        Dim oCache As CacheBDCliente

        Try

            'Obtenemos el idTipoDocumentoTitulo
            If Me.m_iIdTipoDocumentoTitulo = -1 Then
                'Caso nuevo, obtenemos el id de la fila seleccionada
                iIdTipoDocumentoTitulo = CInt(Me.m_frm.GridDocumentacion.SelectedRows(0).Cells("Id_Tipo_Documento_Titulo").Value)
            Else
                'Caso edicion y consulta, obtenemos el id del formulario.
                iIdTipoDocumentoTitulo = Me.m_iIdTipoDocumentoTitulo
            End If

            'Obtener los tipos adecuados
            If Me.m_dSetTipos.Tables("TiposDocumentacion") IsNot Nothing Then
                ' Dropping the old table ensures the reload yields a fresh table, so adding the
                ' OrdenAbsoluto column below does not hit a duplicate column name.
                Me.m_dSetTipos.Tables.Remove(m_dSetTipos.Tables("TiposDocumentacion"))
            End If
            oCache = New CacheBDCliente
            ' Fills "TiposDocumentacion" for the chosen title type and the current language.
            oCache.DameTablaSelect(Me.m_dSetTipos, "TiposDocumentacion", sQueryTiposDocumentacionDocumentoCarpetasFinales(iIdTipoDocumentoTitulo, ResourcesPool.ActualLanguage))


            'Order por el orden del documento. Rollo: lista-> tree (primer-atras)
            m_dSetTipos.Tables("TiposDocumentacion").Columns.Add("OrdenAbsoluto", Type.GetType("System.String"))
            ' OrdenAbsoluto is a string key that puts children after their parent. For example, a
            ' top-level row with Orden 2 gets "2", and its child with Orden 1 gets "21". Because
            ' the key is a string, it sorts as text, so "10" comes before "2".
            For Each dRowTipoDocumento In m_dSetTipos.Tables("TiposDocumentacion").Rows
                If dRowTipoDocumento("Orden_Padre") Is DBNull.Value Then
                    'primer nivel
                    dRowTipoDocumento("OrdenAbsoluto") = CStr(dRowTipoDocumento("Orden")).Trim
                Else
                    'etc. nivel
                    dRowTipoDocumento("OrdenAbsoluto") = CStr(dRowTipoDocumento("Orden_Padre")).Trim & CStr(dRowTipoDocumento("Orden")).Trim
                End If
            Next

            'Filtrar y ordenar
            dTableTiposDoc = New DataTable()
            dTableTiposDoc.Columns.Add("Id_Documentacion")
            dTableTiposDoc.Columns.Add("Nombre")
            Dim aSelectResults() As DataRow
            ' Keeps only rows with Permite_Anexar_Archivos=1, sorted by the key built above, and
            ' copies them into a two-column table for binding.
            aSelectResults = m_dSetTipos.Tables("TiposDocumentacion").Select("Permite_Anexar_Archivos=1", "OrdenAbsoluto")
            For Each dRowTipoDocumento In aSelectResults
                dRowTipoDocumento2 = dTableTiposDoc.NewRow
                dRowTipoDocumento2("Id_Documentacion") = dRowTipoDocumento("Id_Documentacion")
                dRowTipoDocumento2("Nombre") = dRowTipoDocumento("Nombre")
                dTableTiposDoc.Rows.Add(dRowTipoDocumento2)
            Next
            ' Binding the list box must be cleared before Items.Clear, because WinForms does not
            ' allow clearing the items of a data-bound list.
            Me.m_frm.chkListTiposDocumentacion.SuspendLayout()
            Me.m_frm.chkListTiposDocumentacion.DataSource = Nothing
            Me.m_frm.chkListTiposDocumentacion.Items.Clear()
            Me.m_frm.chkListTiposDocumentacion.DataSource = dTableTiposDoc
            ' With these members set, CheckedItems and Items return DataRowView objects. Other
            ' methods read them late-bound with .Item("Id_Documentacion"), which Option Strict Off
            ' permits.
            Me.m_frm.chkListTiposDocumentacion.DisplayMember = "Nombre"
            Me.m_frm.chkListTiposDocumentacion.ValueMember = "Id_Documentacion"
            Me.m_frm.chkListTiposDocumentacion.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If oCache IsNot Nothing Then oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Binds the delegations by name and uses Id_Entidad_Delegacion as the value, which is what
    ''' ComprobarDatos and the insert and update calls read back.
    ''' </summary>
    Private Sub RellenarComboDelegaciones()
        Try
            Me.m_frm.cmbDelegacion.DataSource = Me.m_dSetTipos.Tables("Delegaciones")
            Me.m_frm.cmbDelegacion.DisplayMember = "Nombre"
            Me.m_frm.cmbDelegacion.ValueMember = "Id_Entidad_Delegacion"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads the detail panel from the selected grid row: delegation, documentation type check,
    ''' date, observations, paths and the row's stored files.
    ''' </summary>
    Private Sub RellenarDatosEdicion()
        Dim iCont As Integer
        Dim iIgID As Integer
        Dim estado As CheckState


        Try

            ' Falls back to the first row when nothing is selected. Rows(0) throws if the grid is
            ' empty.
            If Me.m_frm.GridDocumentacion.SelectedRows.Count = 0 Then
                Me.m_frm.GridDocumentacion.Rows(0).Selected = True
            End If

            'Rellenamos el resto de los controles
            m_frm.cmbDelegacion.SelectedValue = m_frm.GridDocumentacion.SelectedRows(0).Cells("Id_Delegacion").Value

            ' The type list is rebuilt first, because the check states below are set on the new
            ' items.
            RellenarCheckListTiposDocumentacion()
            m_bCargandoDatos = True
            ' Checks only the item whose Id_Documentacion equals the selected row's value and
            ' unchecks the rest. For example, with items 5, 8 and 12 and a row holding 8, only
            ' index 1 ends up checked.
            For iCont = 0 To Me.m_frm.chkListTiposDocumentacion.Items.Count - 1
                iIgID = CInt(Me.m_frm.chkListTiposDocumentacion.Items(iCont).Item("Id_Documentacion"))
                'Obtener el estado del elemento actual (checked/unchecked)
                If iIgID = Me.m_frm.GridDocumentacion.SelectedRows(0).Cells("Id_Documentacion").Value Then
                    estado = CheckState.Checked
                Else
                    estado = CheckState.Unchecked
                End If
                Me.m_frm.chkListTiposDocumentacion.SetItemCheckState(iCont, CType(estado, CheckState))
            Next
            m_bCargandoDatos = False

            ' These cells are read by their localized captions, because RellenarDatos renamed the
            ' columns.
            Me.m_frm.dtpFechaEntrada.Value = Me.m_frm.GridDocumentacion.SelectedRows(0).Cells(ResourcesPool.GetString("TextColumnFecha_Entrada")).Value
            Me.m_frm.txtObservaciones.Text = Me.m_frm.GridDocumentacion.SelectedRows(0).Cells(ResourcesPool.GetString("TextColumnObservacionesDocumentacion")).Value

            'Les damos valores a las rutas
            GetRutas()

            ' Shows the files stored for this row's documentation type, read from the "Archivos"
            ' table already loaded.
            CargarListArchivos(CInt(Me.m_frm.GridDocumentacion.SelectedRows(0).Cells("Id_Documentacion").Value), True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the detail panel for a new record: the default delegation, the type list, today's
    ''' date, empty observations and an empty file list.
    ''' </summary>
    Private Sub RellenarDatosEdicionNueva()
        Try
            'Rellenamos el resto de los controles
            If Me.m_dSetTipos.Tables("Delegaciones").Select("Id_Entidad_Delegacion = " & EstadoDeUsuario.CodigoDelegacion).Length = 0 Then
                Me.m_frm.cmbDelegacion.SelectedValue = 0
            Else
                Me.m_frm.cmbDelegacion.SelectedValue = EstadoDeUsuario.CodigoDelegacion
            End If
            RellenarCheckListTiposDocumentacion()

            Me.m_frm.dtpFechaEntrada.Value = Now
            Me.m_frm.txtObservaciones.Text = ""
            ' The list view is only cleared here. CargarListArchivos rebuilds it when files are
            ' staged.
            Me.m_frm.listViewArchivos.Clear()

            'Les damos valores a las rutas
            GetRutas()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Shows an error and moves focus to the first missing input. It returns False if no
    ''' documentation type is checked or the delegation value is 0.
    ''' </summary>
    Private Function ComprobarDatos() As Boolean
        Try

            ' At least one type must be checked, since Aceptar uses the first checked one.
            If Me.m_frm.chkListTiposDocumentacion.CheckedItems.Count = 0 Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIndicarTipoDocumentacion"))
                Me.m_frm.chkListTiposDocumentacion.Focus()

                Return False

            End If

            If Me.m_frm.cmbDelegacion.SelectedValue = 0 Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIndicarDelegacion"))
                Me.m_frm.cmbDelegacion.Focus()

                Return False
            End If

            Return True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns True on the first list item whose name matches the file name of sFile, and otherwise
    ''' the default False. Only names are compared, so "C:\a\x.pdf" and "D:\b\x.pdf" count as the
    ''' same file.
    ''' </summary>
    Private Function ExisteArchivoEnListview(ByVal sFile As String) As Boolean
        Dim iIndex As Integer
        Try
            For iIndex = 0 To Me.m_frm.listViewArchivos.Items.Count - 1
                'Comprobamos que no exista un archivo con el mismo nombre 
                If IOUtils.GetFileNameFromPath(sFile).Trim = Me.m_frm.listViewArchivos.Items(iIndex).SubItems(0).Text.Trim Then
                    ExisteArchivoEnListview = True
                    Exit Function
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds the 16x16 icon list from the resource keys in oArrayRecursosImagenes and attaches it
    ''' to the file list view.
    ''' </summary>
    Private Sub InicializarImageList()

        Dim oImagen As Image
        Dim iContRecursos As Integer
        Try

            With Me.m_frm.ImageListIconos
                .Images.Clear()
                .ImageSize = New Size(16, 16)
                For iContRecursos = 0 To Me.oArrayRecursosImagenes.Length - 1
                    oImagen = ResourcesPool.GetBitmap(Me.oArrayRecursosImagenes(iContRecursos))
                    .Images.Add(oImagen)
                Next
            End With
            Me.m_frm.listViewArchivos.SmallImageList = Me.m_frm.ImageListIconos


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the file list from either the stored "Archivos" rows (bCargarDeBBDD True) or the
    ''' staged local paths. The newest file is shown first.
    ''' </summary>
    Private Sub CargarListArchivos(ByVal iIdDocumentacion As Integer, ByVal bCargarDeBBDD As Boolean)
        Dim dTableArchivos As DataTable
        Dim drRowArchivos As DataRow
        Dim columnSorter As ListViewColumnSorter
        Dim iCont As Integer

        Dim iIdDocumentoGrid As Integer
        Dim sRutaArchivo As String
        Dim drDatosArchivos() As DataRow
        Dim drRowArchivo As DataRow
        Try
            ' The list view is replaced rather than cleared, so no columns from an earlier binding
            ' remain.
            Me.m_frm.listViewArchivos.Clear()
            IniciarListViewArchivos()

            ' The column order is a contract. Delete and open handlers read the subitems by index:
            ' 2 is Id_Archivo and 3 is Ruta.
            dTableArchivos = New DataTable("Documentos")
            dTableArchivos.Columns.Add("Documento")
            dTableArchivos.Columns.Add("Fecha_Creacion")
            dTableArchivos.Columns.Add("Id_Archivo")
            dTableArchivos.Columns.Add("Ruta")

            If bCargarDeBBDD Then
                ' Same rule as GetRutas: with no document id on the form, the grid's "Doc" value
                ' is used.
                If m_iIdDocumento = -1 Then
                    'Caso nuevo, obtenemos el id de la fila seleccionada
                    iIdDocumentoGrid = CInt(Me.m_frm.GridDocumentacion.SelectedRows(0).Cells("Doc").Value)
                Else
                    'Caso edicion y consulta, obtenemos el id del formulario.
                    iIdDocumentoGrid = m_iIdDocumento
                End If
                ' The filter is built by string concatenation. For example, document 7 and
                ' documentation 12 give "Id_Documento = 7 AND Id_Documentacion = 12".
                drDatosArchivos = m_dSetDatos.Tables("Archivos").Select("Id_Documento = " & iIdDocumentoGrid & " AND Id_Documentacion = " & iIdDocumentacion)
                For Each drRowArchivo In drDatosArchivos
                    drRowArchivos = dTableArchivos.NewRow
                    drRowArchivos(0) = IOUtils.GetFileNameFromPath(CStr(drRowArchivo("Ruta")))
                    drRowArchivos(1) = drRowArchivo("Fecha_Entrada")
                    drRowArchivos(2) = drRowArchivo("Id_Archivo")
                    drRowArchivos(3) = drRowArchivo("Ruta")
                    dTableArchivos.Rows.Add(drRowArchivos)
                Next
            Else
                ' Staged files have no server record yet, so they get Id_Archivo -1, the current
                ' time and their full local path as Ruta. The double-click handler opens that path
                ' directly.
                If m_oRutasArchivosSubir IsNot Nothing AndAlso m_oRutasArchivosSubir.Count > 0 Then
                    For Each sRutaArchivo In m_oRutasArchivosSubir
                        drRowArchivos = dTableArchivos.NewRow
                        drRowArchivos(0) = IOUtils.GetFileNameFromPath(sRutaArchivo)
                        drRowArchivos(1) = Now
                        drRowArchivos(2) = -1
                        drRowArchivos(3) = sRutaArchivo
                        dTableArchivos.Rows.Add(drRowArchivos)
                    Next
                End If
            End If

            ' With no rows the fresh list view stays unbound and without columns.
            If dTableArchivos.Rows.Count > 0 Then
                With Me.m_frm.listViewArchivos
                    .Bind(dTableArchivos)
                    ' The zero widths hide Id_Archivo and Ruta, while their subitem text stays
                    ' readable.
                    .Columns(0).Width = CInt("240")
                    .Columns(1).Width = CInt("145")
                    .Columns(2).Width = CInt("0")
                    .Columns(3).Width = CInt("0")
                    .ChangeLanguage(ResourcesPool.Manager)
                    For iCont = 0 To dTableArchivos.Rows.Count - 1
                        ' Index 0 is the file icon loaded by InicializarImageList.
                        .Items(iCont).ImageIndex = 0
                    Next

                    ' Sorts on column 1 (the date) as dates, descending.
                    columnSorter = New ListViewColumnSorter(1)
                    columnSorter.Sorting = SortOrder.Descending
                    columnSorter.CompararPor = ListViewColumnSorter.TipoCompare.Fecha
                    .Sorting = SortOrder.Descending
                    .ListViewItemSorter = columnSorter
                    .Sort()
                End With
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the file list view with a new WinListView at a fixed location and size inside
    ''' grpDatosDocumentacion.
    ''' </summary>
    Private Sub IniciarListViewArchivos()

        Try
            ' The old instance is removed from the group before the field is pointed at a new one,
            ' so only one list view sits in the panel.
            Me.m_frm.grpDatosDocumentacion.Controls.Remove(Me.m_frm.listViewArchivos)
            Me.m_frm.listViewArchivos = New Gui.Forms.WinListView
            Me.m_frm.listViewArchivos.AllowColumnReorder = True
            Me.m_frm.listViewArchivos.AutoArrange = False
            Me.m_frm.listViewArchivos.Cursor = Cursors.Default
            Me.m_frm.listViewArchivos.FullRowSelect = True
            Me.m_frm.listViewArchivos.Location = New Point(376, 176)
            Me.m_frm.listViewArchivos.Name = "listViewArchivos"
            Me.m_frm.listViewArchivos.ResourceKeyForToolTip = CType(Nothing, String)
            Me.m_frm.listViewArchivos.ShowHandCursor = False
            Me.m_frm.listViewArchivos.Size = New Size(411, 79)
            Me.m_frm.listViewArchivos.View = View.Details

            Me.m_frm.grpDatosDocumentacion.Controls.Add(Me.m_frm.listViewArchivos)
            ' Index 0 places the list view at the front of the group's z-order.
            Me.m_frm.grpDatosDocumentacion.Controls.SetChildIndex(Me.m_frm.listViewArchivos, 0)
            ' The new instance needs the icon list assigned again, since the assignment in
            ' InicializarImageList applied to the old one.
            Me.m_frm.listViewArchivos.SmallImageList = Me.m_frm.ImageListIconos

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Downloads a server file as a ZIP buffer, writes it to a uniquely named temporary file under
    ''' CompressionPath, and unpacks it to sFullPathToWrite. It returns True when it completes, and
    ''' failures leave as exceptions.
    ''' </summary>
    Private Function UnSecureReceiveZipFile(ByVal sFullPathToWrite As String, ByVal sFullPathToRead As String) As Boolean
        Dim sDirectoryToWrite As String
        Dim orderFileBuffer As Object
        Dim fsAux As FileStream
        Dim arBuffer() As Byte
        Dim sFilePath As String
        Dim sCompressionDirectory As String
        Try
            ' sFullPathToWrite must contain a backslash, since LastIndexOf returning -1 would make
            ' Substring throw.
            sDirectoryToWrite = sFullPathToWrite.Substring(0, sFullPathToWrite.LastIndexOf("\"))
            If Not Directory.Exists(sDirectoryToWrite) Then Directory.CreateDirectory(sDirectoryToWrite)

            ' Recuperamos el binario ZIP de BBDD
            Dim oServidor As New ServidorFicherosSeguro
            ' The whole file arrives as a single byte array.
            arBuffer = oServidor.GetBufferZipFromFile(sFullPathToRead)

            sCompressionDirectory = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")

            'Creamos un archivo temporal con la información del fichero ZIP
            If Not Directory.Exists(sCompressionDirectory) Then Directory.CreateDirectory(sCompressionDirectory)
            ' A unique name is needed because FileMode.CreateNew below throws if the file already
            ' exists.
            sFilePath = IOUtils.getUniqueFileName(sCompressionDirectory, "Response.zip")

            fsAux = New FileStream(sFilePath, FileMode.CreateNew, FileAccess.Write)

            fsAux.Write(arBuffer, 0, arBuffer.Length)

            'Cerramos el FileStream
            If Not fsAux Is Nothing Then
                ' The stream is closed before unzipping, so the temporary file is complete and not
                ' held open.
                fsAux.Close()
                fsAux = Nothing
            End If

            ' UnzipResponse receives the temporary ZIP path and the final target path.
            UnzipResponse(sFilePath, sFullPathToWrite)
            Return True

        Catch ex As LogSavedException
            Throw ex

        Catch ex As BusinessException
            ' Business errors are rethrown without being logged remotely.
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            'freeing file handle
            If Not fsAux Is Nothing Then
                ' Closes the stream only if the write failed before the close above.
                fsAux.Close()
                fsAux = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the four document paths. For example, with expediente code "EXP1", document 7 and
    ''' subfolder setting "Sub", the relative path is "EXP1\7\Sub", and the server and client paths
    ''' are that relative path under each base.
    ''' </summary>
    Private Sub GetRutas()
        Dim oEntidad As SolteVan.ComponentesDeServidor.Entidad
        Dim str As String
        Dim iIdDocumento As Integer
        Try
            oEntidad = New SolteVan.ComponentesDeServidor.Entidad()
            'RUTAS BASE
            m_sRutaDocumentacionBaseServidor = CStr(oEntidad.GetPathConfig("DocumentacionDocumentos"))
            ' Reads the app configuration. A missing key gives Nothing, and Path.Combine then
            ' throws ArgumentNullException.
            m_sRutaDocumentacionBaseCliente = System.Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos")

            str = System.Configuration.ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionFisica")

            'Caso nuevo, obtenemos el id de la fila seleccionada
            If m_iIdDocumento = -1 Then
                ' Requires a selected grid row when the form has no document id.
                iIdDocumento = CInt(Me.m_frm.GridDocumentacion.SelectedRows(0).Cells("Doc").Value)
            Else
                'Caso edicion y consulta, obtenemos el id del formulario.
                iIdDocumento = m_iIdDocumento
            End If

            'Rutas correspondientes a esta documentacion otros
            m_sRutaDocumentacionRelativa = Path.Combine(m_sCodigoExpediente, CStr(iIdDocumento))
            ' After the line above the path is "EXP1\7". Adding the configured subfolder gives
            ' "EXP1\7\Sub".
            m_sRutaDocumentacionRelativa = Path.Combine(m_sRutaDocumentacionRelativa, str)
            ' Path.Combine drops the base if the relative part is rooted, so the relative path
            ' must not start with a drive or backslash.
            m_sRutaDocumentacionServidor = Path.Combine(m_sRutaDocumentacionBaseServidor, m_sRutaDocumentacionRelativa)
            m_sRutaDocumentacionCliente = Path.Combine(m_sRutaDocumentacionBaseCliente, m_sRutaDocumentacionRelativa)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If oEntidad IsNot Nothing Then oEntidad = Nothing
        End Try
    End Sub

    ' Ruta relativa que se utilizara para acceder por servicio, no se puede cambiar
    'Ruta fisica donde residen los ficheros
    ' Ruta fisica asignada al cliente donde quedaran los ficheros tras una descarga
    ' Ruta real (cliente) de acceso a estos ficheros
#Region "Tratamiento de eventos"

    ''' <summary>
    ''' Opens an empty detail panel. The button is only enabled in ConsultaEdicion, so a document id
    ''' is always present here.
    ''' </summary>
    Friend Sub btnNuevo_Click()
        Try
            Me.m_iEstadoForm = EstadosForm.EdicionNuevo
            ActivarControles()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected row in the detail panel. It is editable when a document id was given and
    ''' read-only otherwise.
    ''' </summary>
    Friend Sub btnEditar_Click()
        Try
            'Solo permitimos editar si hay una fila seleccionada
            If Me.m_frm.GridDocumentacion.SelectedRows.Count = 1 AndAlso Me.m_frm.GridDocumentacion.RowCount > 1 Then
                ' Exactly one selected row is required by the condition above, which
                ' ActivarControles then reads as SelectedRows(0).
                If Me.m_iIdDocumento <> -1 Then
                    Me.m_iEstadoForm = EstadosForm.EdicionModificacion
                Else
                    Me.m_iEstadoForm = EstadosForm.EdicionConsulta
                End If
                ActivarControles()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' After the user confirms, deletes the selected physical documentation record on the server
    ''' and reloads the grid.
    ''' </summary>
    Friend Sub btnEliminar_Click()
        Dim strResTxt As String
        Dim res As DialogResult
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try
            ' The same single-selection condition as btnEditar.
            If Me.m_frm.GridDocumentacion.SelectedRows.Count = 1 AndAlso Me.m_frm.GridDocumentacion.RowCount > 1 Then
                'Comprobamos si estamos seguros de eliminar la documentación

                strResTxt = ResourcesPool.GetString("TextSeguroEliminarDocumentacion")
                res = WinMsgForm.ShowQuestion(strResTxt, MessageBoxButtons.OKCancel)

                Select Case res
                    Case DialogResult.OK
                        oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                        ' The record is identified by the hidden Id_Documentacion_Fisica column
                        ' and is deleted together with the connected user.
                        oDocumento.DeleteDocumentacionTramitadaFisica(CInt(Me.m_frm.GridDocumentacion.SelectedRows(0).Cells("Id_Documentacion_Fisica").Value), EstadoDeUsuario.UsuarioConectado)
                        ' Reloading in this order gives RellenarDatos a fresh DataSet to rename.
                        GetDatos()
                        RellenarDatos()
                    Case DialogResult.Cancel
                End Select

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If oDocumento IsNot Nothing Then oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' From any editing state, returns to the browsing state that matches the document id and drops
    ''' staged files. From a browsing state, closes the form.
    ''' </summary>
    Friend Sub btnCancelar_Click()
        Try
            'Si estamos editando un registro
            If (Me.m_iEstadoForm = EstadosForm.EdicionModificacion) Or (Me.m_iEstadoForm = EstadosForm.EdicionNuevo) Or (Me.m_iEstadoForm = EstadosForm.EdicionConsulta) Then
                If Me.m_iIdDocumento <> -1 Then
                    Me.m_iEstadoForm = EstadosForm.ConsultaEdicion
                Else
                    Me.m_iEstadoForm = EstadosForm.Consulta
                End If
                ' Staged files were never uploaded, so clearing the list is all that is needed to
                ' discard them.
                If Me.m_oRutasArchivosSubir IsNot Nothing Then Me.m_oRutasArchivosSubir.Clear()
                ActivarControles()
            Else
                'Cerramos la ventana
                Me.m_frm.Close()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Saves the detail panel. In EdicionNuevo it inserts a record and then uploads the staged
    ''' files. In EdicionModificacion it updates the selected record. Afterwards it reloads and
    ''' returns to ConsultaEdicion.
    ''' </summary>
    Friend Sub btnAceptar_Click()
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim oClient As RemoteFileClient
        Dim iIdDocumentacionSeleccionado As Integer
        Dim iIdDocumentacionTramitadaVieja As Integer
        Dim iIdDocumentacionTramitadaNueva As Integer
        Dim iCont As Integer
        Dim iIdGrupoDocumental As Integer
        Dim sRutaServidor As String
        Dim sRutaRelativa As String
        Dim sRuta As String

        Try
            ' Nothing is saved and the state is kept when validation fails.
            If Me.ComprobarDatos() Then
                'Obtenemos el tipo de documentación seleccionado
                oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                ' CheckedIndices also lists indeterminate items, so the state is tested and the
                ' first fully checked item wins.
                For Each iCont In Me.m_frm.chkListTiposDocumentacion.CheckedIndices
                    If Me.m_frm.chkListTiposDocumentacion.GetItemCheckState(iCont) = CheckState.Checked Then
                        iIdDocumentacionSeleccionado = CInt(Me.m_frm.chkListTiposDocumentacion.Items(iCont).Item("Id_Documentacion"))
                        Exit For
                    End If
                Next

                Select Case m_iEstadoForm
                    ' The group is looked up in TiposDocumentacion by the selected id. The
                    ' checklist was built from that table, so a matching row exists.
                    Case EstadosForm.EdicionNuevo
                        'Obtenemos el id grupo documental seleccionado
                        iIdGrupoDocumental = CInt(Me.m_dSetTipos.Tables("TiposDocumentacion").Select("Id_Documentacion = " & iIdDocumentacionSeleccionado)(0)("Id_Grupo_Documental"))

                        ' The new record gets the expediente and document ids, the group and type,
                        ' the delegation, the entry date, the observations and the user.
                        oDocumento.InsertDocumentacionTramitadaFisica( _
                                                     CInt(Me.m_iIdExpediente), _
                                                     Me.m_iIdDocumento, _
                                                     iIdGrupoDocumental, _
                                                     iIdDocumentacionSeleccionado, _
                                                     CInt(Me.m_frm.cmbDelegacion.SelectedValue), _
                                                     Me.m_frm.dtpFechaEntrada.Value, _
                                                     Me.m_frm.txtObservaciones.Text, _
                                                     EstadoDeUsuario.UsuarioConectado)

                        'Subimos los ficheros que existieran
                        If Me.m_oRutasArchivosSubir IsNot Nothing Then
                            ' The upload subfolder is named after the first checked type.
                            iIdDocumentacionTramitadaNueva = CInt(Me.m_frm.chkListTiposDocumentacion.CheckedItems(0).Item("Id_Documentacion"))

                            ' For example, type 12 and relative path "EXP1\7\Sub" give the server
                            ' folder "<server base>\EXP1\7\Sub\12\" and the stored path prefix
                            ' "EXP1\7\Sub\12\".
                            sRutaServidor = Path.Combine(Me.m_sRutaDocumentacionServidor, CStr(iIdDocumentacionTramitadaNueva)) + "\"
                            sRutaRelativa = Path.Combine(Me.m_sRutaDocumentacionRelativa, CStr(iIdDocumentacionTramitadaNueva)) + "\"

                            oClient = New RemoteFileClient
                            oClient.ServerFolderPath = sRutaServidor
                            ' Staged paths whose files no longer exist are skipped without a
                            ' message.
                            For Each sRuta In m_oRutasArchivosSubir
                                'Nos aseguramos de que exista
                                If System.IO.File.Exists(sRuta) Then
                                    'Enviamos el fichero
                                    oClient.SendFile(sRuta)
                                    ' Each file is registered after it is sent, with its stored
                                    ' path formed from the relative folder and the file name, such
                                    ' as "EXP1\7\Sub\12\a.pdf".
                                    oDocumento.InsertArchivoDocumentacionTramitadaFisica(Me.m_iIdExpediente, Me.m_iIdDocumento, iIdDocumentacionTramitadaNueva, Now, sRutaRelativa + IOUtils.GetFileNameFromPath(sRuta), EstadoDeUsuario.UsuarioConectado)
                                End If
                            Next
                        End If
                    ' The update receives both the new type and the old one read from the grid, so
                    ' the server can tell whether the type changed.
                    Case EstadosForm.EdicionModificacion
                        iIdDocumentacionTramitadaVieja = CInt(Me.m_frm.GridDocumentacion.SelectedRows(0).Cells("Id_Documentacion").Value)

                        oDocumento.UpdateDocumentacionTramitadaFisica(CInt(Me.m_iIdExpediente), _
                                                     Me.m_iIdDocumento, _
                                                     CInt(Me.m_frm.GridDocumentacion.SelectedRows(0).Cells("Id_Documentacion_Fisica").Value), _
                                                     iIdDocumentacionSeleccionado, _
                                                     iIdDocumentacionTramitadaVieja, _
                                                     CInt(Me.m_frm.cmbDelegacion.SelectedValue), _
                                                     Me.m_frm.dtpFechaEntrada.Value, _
                                                     Me.m_frm.txtObservaciones.Text, _
                                                     EstadoDeUsuario.UsuarioConectado)
                End Select

                ' This state is safe to use unconditionally, because Aceptar is only enabled in
                ' EdicionNuevo and EdicionModificacion, which are reached only with a document id.
                Me.m_iEstadoForm = EstadosForm.ConsultaEdicion
                If Me.m_oRutasArchivosSubir IsNot Nothing Then Me.m_oRutasArchivosSubir.Clear()
                ' Reloads the grid from the server and collapses the detail panel.
                GetDatos()
                RellenarDatos()
                ActivarControles()

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If oDocumento IsNot Nothing Then oDocumento = Nothing
            If oClient IsNot Nothing Then oClient = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick PDFs. In EdicionNuevo they are staged. Otherwise each one is uploaded
    ''' under the first checked type's folder, registered, and the panel is reloaded.
    ''' </summary>
    Friend Sub btnArchivo_Click()
        Dim dlg As OpenFileDialog
        Dim oServiceClient As RemoteFileClient
        Dim sRuta As String
        Dim iIdDocumentacionTramitadaNueva As Integer
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim sRutaServidor As String
        Dim sRutaRelativa As String
        Try
            ' Outside EdicionNuevo a type must be checked, because it names the upload folder. A
            ' new record may stage files before a type is chosen.
            If Me.m_frm.chkListTiposDocumentacion.CheckedItems.Count = 0 AndAlso m_iEstadoForm <> EstadosForm.EdicionNuevo Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIndicarTipoDocumentacion"))
                Me.m_frm.chkListTiposDocumentacion.Focus()

            Else
                'Creamos El fileDialog
                dlg = New OpenFileDialog()

                'Definimos
                dlg.Multiselect = True
                dlg.RestoreDirectory = True
                ' Only .pdf files are offered.
                dlg.Filter = "Ficheros pdf (*.pdf)|*.pdf"
                If dlg.ShowDialog() = DialogResult.OK Then
                    Me.m_frm.Cursor = Cursors.WaitCursor
                    ' Files whose name is already in the list are rejected one by one with an
                    ' error, and the others are still processed.
                    For Each sRuta In dlg.FileNames
                        'Comprobamos que no existe un fichero con el mismo nombre
                        If Not ExisteArchivoEnListview(sRuta) Then
                            'Subimos el fichero
                            Me.m_frm.Cursor = Cursors.WaitCursor
                            Me.m_frm.Refresh()
                            Application.DoEvents()

                            ' Staged files are shown from the staged list, with Id_Archivo -1.
                            If Me.m_iEstadoForm = EstadosForm.EdicionNuevo Then
                                If Me.m_oRutasArchivosSubir Is Nothing Then Me.m_oRutasArchivosSubir = New ArrayList()
                                ' The check here is on the full path, unlike
                                ' ExisteArchivoEnListview, which compares names.
                                If Me.m_oRutasArchivosSubir.Contains(sRuta) = False Then Me.m_oRutasArchivosSubir.Add(sRuta)
                                CargarListArchivos(-1, False)
                            Else
                                ' In EdicionModificacion the file is sent right away, using the
                                ' same folder layout as btnAceptar_Click.
                                iIdDocumentacionTramitadaNueva = CInt(Me.m_frm.chkListTiposDocumentacion.CheckedItems(0).Item("Id_Documentacion"))
                                sRutaServidor = Path.Combine(Me.m_sRutaDocumentacionServidor, CStr(iIdDocumentacionTramitadaNueva)) + "\"
                                sRutaRelativa = Path.Combine(Me.m_sRutaDocumentacionRelativa, CStr(iIdDocumentacionTramitadaNueva)) + "\"
                                oServiceClient = New RemoteFileClient()
                                oServiceClient.ServerFolderPath = sRutaServidor
                                oServiceClient.SendFile(sRuta)

                                'Comprobamos que se ha subido bien y lo añadimos a la dada
                                oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                                ' The stored path is the relative folder plus the file name, which
                                ' the double-click handler joins to the server base.
                                sRutaRelativa = sRutaRelativa & IOUtils.GetFileNameFromPath(sRuta)
                                oDocumento.InsertArchivoDocumentacionTramitadaFisica(Me.m_iIdExpediente, Me.m_iIdDocumento, iIdDocumentacionTramitadaNueva, Now, sRutaRelativa, EstadoDeUsuario.UsuarioConectado)
                                ' After the reload the grid is rebound, so the saved row index is
                                ' selected again before ActivarControles reads SelectedRows(0).
                                ' This assumes the row order is unchanged.
                                GetDatos()
                                RellenarDatos()
                                Me.m_frm.GridDocumentacion.Rows(m_iFilaSeleccionada).Selected = True
                                ActivarControles()
                            End If

                            ' Repaints after each file so the list reflects progress.
                            Me.m_frm.Refresh()
                        Else
                            'Mostramos un mensaje de error
                            WinMsgForm.ShowError(IOUtils.GetFileNameFromPath(sRuta) & ": " & ResourcesPool.GetString("TextErrorFicheroExistenteEnNodoDirectorio"))
                        End If
                    Next

                End If
            End If
        Catch ex As LogSavedException
            Me.m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            Me.m_frm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every exit so the wait cursor never stays on.
            Me.m_frm.Cursor = Cursors.Default
            If oServiceClient IsNot Nothing Then oServiceClient = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected files. In EdicionNuevo they are only dropped from the staged list and
    ''' the view. Otherwise they are deleted on the server, and any downloaded local copy is removed
    ''' too.
    ''' </summary>
    Friend Sub btnEliminarArchivo_Click()
        Dim oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim iCont As Integer
        Dim sFichero As String
        Dim sRutaTmp As String
        Dim sPregunta As String
        Dim iIdDocumentacionTramitada As Integer
        Dim sRutaServidor As String
        Dim sRutaCliente As String

        Try
            If Me.m_frm.listViewArchivos.SelectedItems.Count > 0 Then
                ' In EdicionNuevo with no type checked, the id stays 0. The paths below then point
                ' at a subfolder named 0.
                If Me.m_frm.chkListTiposDocumentacion.CheckedItems.Count > 0 OrElse m_iEstadoForm <> EstadosForm.EdicionNuevo Then
                    iIdDocumentacionTramitada = CInt(Me.m_frm.chkListTiposDocumentacion.CheckedItems(0).Item("Id_Documentacion"))
                End If
                'Creamos la ruta donde están los ficheros en el Servidor
                sRutaServidor = Path.Combine(Me.m_sRutaDocumentacionServidor, CStr(iIdDocumentacionTramitada)) + "\"
                ' The client folder mirrors the server one and holds previously downloaded copies.
                sRutaCliente = Path.Combine(Me.m_sRutaDocumentacionCliente, CStr(iIdDocumentacionTramitada)) + "\"

                'Si hay más de un Archivo elevimos la oportuna pregunta
                If Me.m_frm.listViewArchivos.SelectedItems.Count > 1 Then
                    ' A single confirmation covers all selected files.
                    sPregunta = ResourcesPool.GetString("TextSeguroEliminarPdfs")
                    If WinMsgForm.ShowQuestion(sPregunta, MessageBoxButtons.OKCancel) = DialogResult.OK Then
                        oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                        'Eliminamos los registros
                        For iCont = 0 To Me.m_frm.listViewArchivos.SelectedItems.Count - 1
                            ' Name and Ruta come from columns 0 and 3 of the list view.
                            sFichero = Me.m_frm.listViewArchivos.SelectedItems(iCont).Text
                            sRutaTmp = Me.m_frm.listViewArchivos.SelectedItems(iCont).SubItems.Item(3).Text

                            ' Staged files only need to leave the list and the view.
                            If Me.m_iEstadoForm = EstadosForm.EdicionNuevo Then
                                If Me.m_oRutasArchivosSubir.Contains(sRutaTmp) Then Me.m_oRutasArchivosSubir.Remove(sRutaTmp)
                                Me.m_frm.listViewArchivos.SelectedItems(iCont).Remove()
                                ' Removing an item shifts the selection, so the index is stepped
                                ' back and the same slot is read again. For example, with 3
                                ' selected the loop removes index 0 three times and then exits
                                ' when none remain.
                                iCont -= 1
                                If Me.m_frm.listViewArchivos.SelectedItems.Count = 0 Then Exit For
                            Else
                                ' Server deletion is by Id_Archivo (column 2), along with the
                                ' server folder, the stored relative path and the user.
                                oDocumento.DeleteArchivoDocumentacionTramitadaFisica(CInt(Me.m_frm.listViewArchivos.SelectedItems(iCont).SubItems.Item(2).Text.Trim), sRutaServidor, sRutaTmp, EstadoDeUsuario.UsuarioConectado)
                            End If

                            'Eliminamos del cliente los ficheros descargados si los hubiera
                            If System.IO.File.Exists(sRutaCliente + sFichero) Then System.IO.File.Delete(sRutaCliente + sFichero)
                        Next
                    Else
                        'Salimos
                        Exit Sub
                    End If
                Else
                    'Un único archivo
                    'Obtenemos la ruta fichero
                    sFichero = Me.m_frm.listViewArchivos.SelectedItems(0).Text
                    ' The file name is also added to the confirmation text.
                    sRutaTmp = Me.m_frm.listViewArchivos.SelectedItems(0).SubItems.Item(3).Text
                    'Elevamos la consulta de si queremos Eliminar el fichero o no
                    sPregunta = ResourcesPool.GetString("TextSeguroEliminarPdf")
                    sPregunta = sPregunta & sFichero & "?"
                    If WinMsgForm.ShowQuestion(sPregunta, MessageBoxButtons.OKCancel) = DialogResult.OK Then

                        ' In EdicionNuevo no server call is made.
                        If Me.m_iEstadoForm = EstadosForm.EdicionNuevo Then
                            If Me.m_oRutasArchivosSubir.Contains(sRutaTmp) Then Me.m_oRutasArchivosSubir.Remove(sRutaTmp)
                            Me.m_frm.listViewArchivos.SelectedItems(0).Remove()
                        Else
                            oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                            oDocumento.DeleteArchivoDocumentacionTramitadaFisica(CInt(Me.m_frm.listViewArchivos.SelectedItems(0).SubItems.Item(2).Text.Trim), sRutaServidor, Me.m_frm.listViewArchivos.SelectedItems(0).SubItems.Item(3).Text, EstadoDeUsuario.UsuarioConectado)
                        End If

                        'Eliminamos del cliente los ficheros descargados si los hubiera
                        If System.IO.File.Exists(sRutaCliente + sFichero) Then System.IO.File.Delete(sRutaCliente + sFichero)
                    Else
                        'Salimos
                        Exit Sub
                    End If

                End If

                'Nos traemos los datos de nuevo de la base de datos
                Me.m_frm.Refresh()

                ' In EdicionNuevo the view was already updated by removing items. Otherwise the
                ' data is reloaded, the same row is selected again and the panel is rebuilt.
                If Me.m_iEstadoForm <> EstadosForm.EdicionNuevo Then
                    GetDatos()
                    RellenarDatos()
                    Me.m_frm.GridDocumentacion.Rows(m_iFilaSeleccionada).Selected = True
                    ActivarControles()
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If oDocumento IsNot Nothing Then oDocumento = Nothing
        End Try
    End Sub

    'Al hacer doble click sobre un archivo lo abrimos
    Friend Sub WinListViewDocumentos_ItemDblClick()
        ' Opens the selected file, or the first one if none is selected. Staged files open from
        ' disk. Stored files open from a local copy when its size matches the server, and are
        ' downloaded first otherwise.
        Dim oDocumento As EstructuraDocumental
        Dim sRutaServidor As String
        Dim sFichero As String
        Dim sRutaLocal As String
        Dim sRutaRemota As String
        Try

            ' Makes the double click act on the first item when no item is selected.
            If Me.m_frm.listViewArchivos.SelectedItems.Count = 0 And Me.m_frm.listViewArchivos.Items.Count > 0 Then
                Me.m_frm.listViewArchivos.Items(0).Selected = True
            End If

            'Realizamos la petición de apertura de Archivo si este existe
            If Me.m_frm.listViewArchivos.SelectedItems.Count > 0 Then
                Me.m_frm.listViewArchivos.Focus()
                Me.m_frm.listViewArchivos.SelectedItems(0).Focused = True
                sFichero = Me.m_frm.listViewArchivos.SelectedItems(0).Text
                sRutaRemota = Me.m_frm.listViewArchivos.SelectedItems(0).SubItems.Item(3).Text
                ' In EdicionNuevo, Ruta holds the full local path of a staged file.
                If Me.m_iEstadoForm = EstadosForm.EdicionNuevo Then
                    IOUtils.StartFile(sRutaRemota)
                Else
                    'Obtenemos la ruta completa
                    sRutaServidor = System.IO.Path.Combine(Me.m_sRutaDocumentacionBaseServidor, CStr(sRutaRemota))

                    ' Ensures the client folder exists. UnSecureReceiveZipFile also creates the
                    ' directory of the final target.
                    If Not Directory.Exists(Me.m_sRutaDocumentacionCliente) Then Directory.CreateDirectory(Me.m_sRutaDocumentacionCliente)
                    sRutaLocal = System.IO.Path.Combine(Me.m_sRutaDocumentacionBaseCliente, CStr(sRutaRemota))
                    ' The local copy lives under the application folder, so the same file always
                    ' maps to the same local path.
                    sRutaLocal = System.Windows.Forms.Application.StartupPath & "\" & sRutaLocal

                    'Comprobamos si el fichero esta en el cliente
                    oDocumento = New EstructuraDocumental()
                    ' The sizes are compared to detect a stale copy. A missing or different copy
                    ' triggers a fresh download.
                    If File.Exists(sRutaLocal) AndAlso (IOUtils.GetSize(sRutaLocal) = oDocumento.GetSizeFile(sRutaServidor)) Then
                        'Hacemos el start file
                        IOUtils.StartFile(sRutaLocal)
                    Else
                        'Nos descargamos el fichero
                        If Me.UnSecureReceiveZipFile(sRutaLocal, sRutaServidor) = True Then
                            ' Opens the file once the download has written it.
                            IOUtils.StartFile(sRutaLocal)
                        Else
                            'Existe un pdf con el mismo nombre en el ondo directorio
                            'o no se ha podido descargar el fichero
                            WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorDescargaFichero"))
                        End If
                    End If
                End If
            End If

        Catch ex As LogSavedException
            ' Unlike the other handlers, errors are shown to the user here and not rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            If oDocumento IsNot Nothing Then oDocumento = Nothing
        End Try
    End Sub

#End Region

End Class
