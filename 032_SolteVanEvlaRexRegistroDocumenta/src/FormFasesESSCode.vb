' Drives the safety and health study phases form. It keeps a reference to that form and a DataSet
' of phases fetched from the server component for the form's expediente and document. Loading and
' refreshing run the same sequence: fill the header labels, fetch the DataSet, bind it to the list
' view, set column widths and, when the user may not edit the delegation, switch the form to view
' mode. Double-click and the new-phase menu build a FormFaseSeguridadySalud and hand it to
' listeners through FormShow. Deletion calls the server and then reloads. Unexpected errors are
' logged remotely once and rethrown as LogSavedException.
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Gui
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.Resources
Imports Generic.DataManager
Public Class FormFasesESSCode

#Region "Constantes"

    ''' <summary>
    ''' Name of the table inside the phases DataSet that feeds the list view; it is also given as
    ''' the DataSet name before that DataSet is replaced.
    ''' </summary>
    Private Const TABLA_FASES As String = "Estudios_Seguridad_Salud"
#End Region

#Region "Miembros privados"

    ''' <summary>
    ''' The form being driven; every control and the expediente and document ids are read from it.
    ''' </summary>
    Private m_frmESS As FormFasesESS

    ''' <summary>
    ''' Replaced on every load. Its row order must match the list view's item order, because
    ''' double-click indexes DataSet rows by the selected item's index.
    ''' </summary>
    Private m_dSetFases As System.Data.DataSet


#End Region

#Region "Eventos"
    ''' <summary>
    ''' Raised with each phase form to open; the subscriber decides how to show it, since nothing
    ''' here displays the form directly.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region "Propiedades"


#End Region

#Region "Miembros públicos"
    ''' <summary>
    ''' Appends the expediente code to the form's caption as it stands at construction time.
    ''' </summary>
    Public Sub New(ByVal frmESS As FormFasesESS)
        m_frmESS = frmESS
        m_frmESS.Text = m_frmESS.Text & m_frmESS.CodigoExpediente
    End Sub

    ''' <summary>
    ''' Reload entry used after changes. A LogSavedException passes through untouched so the error
    ''' is not logged twice; any other exception is logged and replaced.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            Refrescar_Load()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the type from column 3 and the order from column 0 of the DataSet row at the first
    ''' selected item's index. It asks the server whether that phase exists for the expediente and
    ''' document. If it does, FormShow is raised; otherwise a resource message is shown. A selection
    ''' is required.
    ''' </summary>
    Friend Sub listViewFases_ItemDblClick()
        'Identificador del tipo_fase_ss
        Dim idTipoFase_ss As Integer
        Dim idOrden As Integer
        Dim objEstudioseguridadySalud As ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud
        Try
            idTipoFase_ss = CInt(m_dSetFases.Tables(TABLA_FASES).Rows(m_frmESS.listViewFases.SelectedItems(0).Index).Item(3))
            idOrden = CInt(m_dSetFases.Tables(TABLA_FASES).Rows(m_frmESS.listViewFases.SelectedItems(0).Index).Item(0))
            objEstudioseguridadySalud = New ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud
            '' Ahora saquemos la informacion de la fase ESS para ver si existe
            Dim tblDatosFaseESS As DataSet
            tblDatosFaseESS = objEstudioseguridadySalud.DameInformacionDeFase(m_frmESS.Id_Expediente, _
                                                                               m_frmESS.Id_Documento, _
                                                                             idTipoFase_ss, idOrden)
            ' Existence is judged by at least one row in the returned Fase_ESS table.
            If tblDatosFaseESS.Tables("Fase_ESS").Rows.Count > 0 Then
                '' Instanciamos la clase FormfaseSeguridadeSalud para crear una nueva instancia
                '' o para ver los datos de una ya insertada
                Dim frmFaseESS As New FormFaseSeguridadySalud(m_frmESS.Id_Expediente, m_frmESS.Id_Documento, idTipoFase_ss, idOrden)
                frmFaseESS.CodigoExpediente = m_frmESS.m_sExpedienteCodigo
                frmFaseESS.NombreDocumento = m_frmESS.m_sNombreDocumento
                frmFaseESS.FechaEntrada = m_frmESS.m_dtFechaEntrada
                frmFaseESS.FechaVisado = m_frmESS.FechaVisado.ToString
                RaiseEvent FormShow(frmFaseESS, True)
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoExisteFaseESS"))
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            ' The extra log text joins the type id with the raw cell value read again from the
            ' same row.
            LogClient.SaveErrorInRemoteLogFile(ex, idTipoFase_ss & m_dSetFases.Tables(TABLA_FASES).Rows(m_frmESS.listViewFases.SelectedItems(0).Index).Item(3).ToString)
            Throw New LogSavedException
        Finally
            objEstudioseguridadySalud = Nothing
        End Try
    End Sub

#End Region

#Region "Eventos del Form"
    ''' <summary>
    ''' Full first load. It differs from Refrescar_Load only by also appending the expediente code
    ''' to the caption and setting FormId.
    ''' </summary>
    Friend Sub FormEstudioSeguridadySalud_Load()

        Try
            m_frmESS.Text = m_frmESS.Text & m_frmESS.CodigoExpediente
            Cargar_InformacionDocumentoEnControles()
            CargarDataSetFases()
            '' Cargamos los datagrid de las fases ya inicializados
            CargarDataSetFasesEnControles()
            ' For example, expediente code "123" gives FormId "DocFaseSS123".
            m_frmESS.FormId = "DocFaseSS" + m_frmESS.CodigoExpediente

            '' Configurar ListView
            ConfiguracionListView()
            '' Modo de visualización del formulario
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' Reads the delegation id from the first row of the DelegacionTramite table in the
                ' same DataSet, so that table must hold at least one row. Without edit permission
                ' the form becomes read only.
                If Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_dSetFases.Tables("DelegacionTramite").Rows(0).Item("id_delegacion_tramite")) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence as the first load, used by Refrescar after a delete; the caption and FormId
    ''' are left unchanged.
    ''' </summary>
    Friend Sub Refrescar_Load()

        Try
            Cargar_InformacionDocumentoEnControles()
            CargarDataSetFases()
            '' Cargamos los datagrid de las fases ya inicializados
            CargarDataSetFasesEnControles()

            '' Configurar ListView
            ConfiguracionListView()
            '' Modo de visualización del formulario
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If Not Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_dSetFases.Tables("DelegacionTramite").Rows(0).Item("id_delegacion_tramite")) Then
                    ControlesModoConsultaDelegacion()
                End If
            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

#Region "Menus"
    ''' <summary>
    ''' Opens a phase form built only from the expediente and document ids, copying the header data
    ''' so the new form shows the same context.
    ''' </summary>
    Friend Sub MenuNuevaFase()
        Try
            Dim frmESS As New FormFaseSeguridadySalud(m_frmESS.Id_Expediente, m_frmESS.Id_Documento)
            frmESS.CodigoExpediente = m_frmESS.CodigoExpediente
            frmESS.NombreDocumento = m_frmESS.NombreDocumento
            frmESS.FechaEntrada = m_frmESS.FechaEntrada
            frmESS.FechaVisado = m_frmESS.FechaVisado
            RaiseEvent FormShow(frmESS, True)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the first selected phase after a Yes confirmation. With no selection or a No answer
    ''' nothing happens.
    ''' </summary>
    Friend Sub MenueliminarFaseESS()
        Dim objEstudioseguridadySalud As ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud
        Dim idTipoFase_ss As Integer
        Dim idOrden As Integer
        Try
            If m_frmESS.listViewFases.SelectedItems.Count > 0 Then
                If Gui.Forms.WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageEliminarFaseESS"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ' Here the ids come from the list view's displayed subitems: the type from
                    ' subitem 0 and the order from subitem 3.
                    idTipoFase_ss = CInt(m_frmESS.listViewFases.Items(m_frmESS.listViewFases.SelectedItems(0).Index).SubItems(0).Text)
                    idOrden = m_frmESS.listViewFases.Items(m_frmESS.listViewFases.SelectedItems(0).Index).SubItems(3).Text
                    objEstudioseguridadySalud = New ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud
                    ' The delete is keyed by expediente, type and order; the document id is not
                    ' passed.
                    objEstudioseguridadySalud.BorraEstudioSeguridadSalud(m_frmESS.Id_Expediente, idTipoFase_ss, idOrden)
                    ' Reloads the DataSet and the list so the deleted row disappears and list
                    ' indices stay aligned with DataSet rows.
                    Refrescar()
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objEstudioseguridadySalud = Nothing
        End Try
    End Sub
#End Region
#Region "Métodos Genéricos"
    ''' <summary>
    ''' Copies the folder name and expediente code into the header labels and repaints the form.
    ''' </summary>
    Private Sub Cargar_InformacionDocumentoEnControles()
        Try
            m_frmESS.labelNombreCarpeta.Text = m_frmESS.NombreCarpeta
            m_frmESS.labelCodigoExpediente.Text = m_frmESS.CodigoExpediente

            m_frmESS.Refresh()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

#Region "Operaciones con los datasets"

    ''' <summary>
    ''' The field ends up holding whatever GetFasesESS returns; the empty DataSet created first is
    ''' discarded.
    ''' </summary>
    Private Sub CargarDataSetFases()
        Try
            Dim objEstudioseguridadySalud As New ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud
            If Not m_dSetFases Is Nothing Then
                m_dSetFases = Nothing
            End If
            m_dSetFases = New DataSet(TABLA_FASES)
            m_dSetFases = objEstudioseguridadySalud.GetFasesESS(m_frmESS.Id_Expediente, m_frmESS.Id_Documento)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Private Sub CargarDataSetFasesEnControles()
        Try
            ' Bind receives the DataSet and the table name. ConfiguracionListView runs after this
            ' in both load paths.
            m_frmESS.listViewFases.Bind(m_dSetFases, TABLA_FASES)
            m_frmESS.listViewFases.Refresh()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Configuraciones WinForm"
    ' Estado/Denominaciones
    Private Enum ColumnasListView As Integer
        ESS_Tipo_FaseSS = 0
        TFS_Abreviatura = 1
        TFS_Descripcion = 2
        ESS_Id_Orden = 3
        ESS_TextoDescriptivo = 4
        ESS_Fecha_Entrada = 5
        ESS_Fecha_Visado = 6
    End Enum

    ''' <summary>
    ''' Sets widths by column index, so the list needs at least seven columns. Columns 0 and 4 get
    ''' width 0, so their values stay in the items but are hidden.
    ''' </summary>
    Friend Sub ConfiguracionListView()
        Try
            m_frmESS.listViewFases.Columns(3).Width = 80
            m_frmESS.listViewFases.Columns(0).Width = 0
            m_frmESS.listViewFases.Columns(1).Width = 80
            m_frmESS.listViewFases.Columns(2).Width = 250
            m_frmESS.listViewFases.Columns(4).Width = 0
            m_frmESS.listViewFases.Columns(5).Width = 100
            m_frmESS.listViewFases.Columns(6).Width = 100
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Disables the context menu and switches the form to DisplayModes.View, so the data stays
    ''' visible but cannot be edited.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            Me.m_frmESS.WinContextMenu.Enabled = False
            Me.m_frmESS.ChangeDisplayMode(DisplayModes.View)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub



#End Region

End Class
