' Drives a bank-branch record form: it loads the branch and its bank name into the form's text
' boxes, lets the user edit them, and saves either an update of a stored branch or the insert of a
' new one. The form's IdEntidad decides the path: -1 means an unsaved branch, so saving inserts,
' cancelling closes the form and the address, phone and mail editors are refused; any other value
' means a stored branch that is updated in place. m_dSetOficinaBanco holds the loaded row and is
' the reference both for detecting changes and for restoring the controls on cancel or a failed
' save. Addresses, phones and mails come in a second dataset, fetched in the current language and
' bound to three list views. Every method logs unexpected exceptions remotely and rethrows them as
' LogSavedException, passing already-logged ones through untouched.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Utils
Imports SolteVan.ComponentesDeServidor.Seguridad


Imports Generic.Log
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports Generic.UtilityForms


Public Class FormFichaOficinaBancoCode

#Region "Declaraciones"

    ''' <summary>
    ''' The form this class controls; every method reads its IdEntidad or IdBanco or writes to its
    ''' controls, so the constructor must have set it before any other call.
    ''' </summary>
    Private m_frmMeFormFichaOficinaBanco As FormFichaOficinaBanco

    ''' <summary>
    ''' Branch data as returned by the data layer or as built on insert; the code reads its
    ''' OficinaBancos table (also as table 0) and its Nombre_Banco table, whose first row's "nombre"
    ''' column holds the bank name.
    ''' </summary>
    Private m_dSetOficinaBanco As DataSet
    ''' <summary>
    ''' Address, phone and mail lists for the branch, with tables Domicilios, Telefonos and Mails
    ''' bound to the three list views; it stays Nothing until a stored branch is loaded.
    ''' </summary>
    Private m_dSetDomTelMails As DataSet
    Private m_dSetTipos As DataSet

    'Campos de la tabla OficinaBanco
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_ID_BANCO As String = "Id_Entidad_Banco"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    ''' <summary>
    ''' The branch code edited in WinTextBoxCodigo is stored in column Numero_Oficina.
    ''' </summary>
    Private Const CAMPO_CODIGO As String = "Numero_Oficina"
    'Campos auxiliares
    Private Const TABLA_OFICINABANCO As String = "OficinaBancos"

#End Region

#Region "Load"

    ''' <summary>
    ''' Only stores the form reference; nothing is loaded until FormFichaOficinaBanco_Load runs.
    ''' </summary>
    Public Sub New(ByRef frmFormFichaOficinaBanco As FormFichaOficinaBanco)
        MyBase.New()
        Try
            m_frmMeFormFichaOficinaBanco = frmFormFichaOficinaBanco

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads the branch record even for a new branch (-1), so the bank name appears on screen; for
    ''' a stored branch it also loads the contacts, locks the NIF and shows the form read-only. The
    ''' title is set last because the "existente" case builds it from the bank, name and code text
    ''' the loaders have just written.
    ''' </summary>
    Friend Sub FormFichaOficinaBanco_Load()
        Try
            CargarDataSetOficinaBanco()
            CargarDataSetOficinaBancoEnControles()

            If Not m_frmMeFormFichaOficinaBanco.IdEntidad = -1 Then
                CargarDataSetDomTelMails()
                CargarDataSetDomTelMailEnControles()
                ' The NIF can be entered only while creating a branch; LimpiarControles enables it
                ' again.
                m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.Enabled = False
                ' Layout is suspended while ChangeDisplayMode switches many controls, so the form
                ' lays itself out once on ResumeLayout.
                m_frmMeFormFichaOficinaBanco.SuspendLayout()
                m_frmMeFormFichaOficinaBanco.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaOficinaBanco.ResumeLayout()
                EstablecerPropiedadesFormulario("existente")
            Else
                EstablecerPropiedadesFormulario("nuevo")
                ' A new branch opens with the panel enabled for input; a successful save or a
                ' cancel disables it again.
                m_frmMeFormFichaOficinaBanco.WinRoundPanel1.Enabled = True
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#End Region

#Region "Menúes"

    ''' <summary>
    ''' Switches a stored branch to edit mode while keeping NIF and bank read-only, matching
    ''' GuardarCambios, which never writes those two fields. An unsaved branch gets an error message
    ''' instead.
    ''' </summary>
    Friend Sub MenuEditarDatosOficinaBanco()
        Try
            If Not m_frmMeFormFichaOficinaBanco.IdEntidad = -1 Then
                m_frmMeFormFichaOficinaBanco.SuspendLayout()
                m_frmMeFormFichaOficinaBanco.ChangeDisplayMode(DisplayModes.Edit)
                m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaOficinaBanco.textBanco.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaOficinaBanco.ResumeLayout()
                m_frmMeFormFichaOficinaBanco.WinRoundPanel1.Enabled = True

            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditarOficina"))

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    Friend Sub MenuEditarDirecciones()
        Try
            ' Allowed for any id other than -1, that is, only for a saved branch.
            If Not m_frmMeFormFichaOficinaBanco.IdEntidad = -1 Then
                ' The editor works through the form's TablesManager1 and takes the entity id as a
                ' string; the lists are refetched and rebound only when it returns True.
                Dim mgrDirecciones As New ConfiguracionABMs(m_frmMeFormFichaOficinaBanco.TablesManager1)
                If mgrDirecciones.ABMDomicilios(CType(m_frmMeFormFichaOficinaBanco.IdEntidad, String), AgrupadoresTipos.Oficina) Then
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                mgrDirecciones = Nothing

            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' Same flow as MenuEditarDirecciones, for phones; this editor takes no grouping type.
    ''' </summary>
    Friend Sub MenuEditarTelefonos()
        Try
            If Not m_frmMeFormFichaOficinaBanco.IdEntidad = -1 Then
                Dim mgrTelefonos As New ConfiguracionABMs(m_frmMeFormFichaOficinaBanco.TablesManager1)
                If mgrTelefonos.ABMTelefonos(CType(m_frmMeFormFichaOficinaBanco.IdEntidad, String)) Then
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                mgrTelefonos = Nothing
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Same flow for mails: refused for an unsaved branch, lists reloaded only when the editor
    ''' returns True.
    ''' </summary>
    Friend Sub MenuEditarMails()
        Try
            If Not m_frmMeFormFichaOficinaBanco.IdEntidad = -1 Then
                Dim mgrMails As New ConfiguracionABMs(m_frmMeFormFichaOficinaBanco.TablesManager1)
                If mgrMails.ABMMails(CType(m_frmMeFormFichaOficinaBanco.IdEntidad, String)) Then
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                mgrMails = Nothing
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Resets the form for entering a new branch. LimpiarControles sets IdEntidad to -1, which
    ''' routes the next Aceptar to the insert path and makes ChangeLanguage take its "nuevo" branch;
    ''' LimpiarVariables then drops both datasets.
    ''' </summary>
    Friend Sub MenuNuevo()
        Try
            '>>Refrescar la vista
            LimpiarControles()
            LimpiarVariables()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Botones"

    ''' <summary>
    ''' Validates the required fields first, then updates (stored branch) or inserts (-1); only on
    ''' success does the form return to view mode with the panel disabled. A failed validation
    ''' leaves the form as it is, since ComprobarCamposObligatorios has already shown its message.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Try
            If Not m_frmMeFormFichaOficinaBanco.IdEntidad = -1 Then
                If ComprobarCamposObligatorios() Then
                    If GuardarCambios() Then
                        m_frmMeFormFichaOficinaBanco.SuspendLayout()
                        m_frmMeFormFichaOficinaBanco.ChangeDisplayMode(DisplayModes.View)
                        m_frmMeFormFichaOficinaBanco.ResumeLayout()
                        m_frmMeFormFichaOficinaBanco.WinRoundPanel1.Enabled = False
                    Else
                        ' On a failed update GuardarCambios has rejected the row changes, so
                        ' reloading the controls puts the stored values back on screen over the
                        ' user's edits.
                        WinMsgForm.ShowError(ResourcesPool.DefaultError)
                        CargarDataSetOficinaBancoEnControles()
                    End If
                End If
            Else
                If ComprobarCamposObligatorios() Then
                    If GuardarNuevoOficinaBanco() Then
                        m_frmMeFormFichaOficinaBanco.SuspendLayout()
                        m_frmMeFormFichaOficinaBanco.ChangeDisplayMode(DisplayModes.View)
                        m_frmMeFormFichaOficinaBanco.ResumeLayout()
                        m_frmMeFormFichaOficinaBanco.WinRoundPanel1.Enabled = False

                    Else

                        ' The controls are not reloaded here: a failed insert leaves
                        ' m_dSetOficinaBanco as Nothing and IdEntidad at -1, so the typed values
                        ' stay on screen for another attempt.
                        WinMsgForm.ShowError(ResourcesPool.DefaultError)
                    End If
                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' For a stored branch the edits are discarded by refilling the controls from
    ''' m_dSetOficinaBanco: edits live only in the controls until a save, and saves accept or reject
    ''' their row changes. For an unsaved branch the whole form is closed.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Try
            If Not m_frmMeFormFichaOficinaBanco.IdEntidad = -1 Then
                CargarDataSetOficinaBancoEnControles()
                m_frmMeFormFichaOficinaBanco.SuspendLayout()
                m_frmMeFormFichaOficinaBanco.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaOficinaBanco.ResumeLayout()
                m_frmMeFormFichaOficinaBanco.WinRoundPanel1.Enabled = False

            Else

                m_frmMeFormFichaOficinaBanco.Close()
                m_frmMeFormFichaOficinaBanco.Dispose()
                ' After this the reference is Nothing, so no further method of this instance may
                ' be called.
                m_frmMeFormFichaOficinaBanco = Nothing
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Metodos privados"

#Region "Carga"

    ''' <summary>
    ''' Looks up the owning bank from the branch id, stores it in the form's IdBanco, then fetches
    ''' the branch dataset with both ids; the update and the insert later reuse that IdBanco. The
    ''' DataSet created first is replaced by the one the data layer returns.
    ''' </summary>
    Private Sub CargarDataSetOficinaBanco()
        Dim oficinas As OficinaBanco = Nothing
        Dim Id_Banco As Integer
        Try
            oficinas = New OficinaBanco
            m_dSetOficinaBanco = New DataSet(TABLA_OFICINABANCO)
            Id_Banco = oficinas.GetIdBancoFromIdOficina(m_frmMeFormFichaOficinaBanco.IdEntidad)
            m_frmMeFormFichaOficinaBanco.IdBanco = Id_Banco

            m_dSetOficinaBanco = oficinas.GetOficinaBanco(m_frmMeFormFichaOficinaBanco.IdEntidad, m_frmMeFormFichaOficinaBanco.IdBanco)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oficinas Is Nothing Then oficinas = Nothing
        End Try
    End Sub

    Private Sub CargarDataSetOficinaBancoEnControles()
        Dim drOficinaBanco As DataRow

        Try


            ' The bank name is read before the branch table is checked, so Nombre_Banco must hold
            ' at least one row; an empty table makes the indexer throw, which surfaces as a
            ' LogSavedException.
            m_frmMeFormFichaOficinaBanco.textBanco.Text = m_dSetOficinaBanco.Tables("Nombre_Banco").Rows(0)("nombre").ToString()

            ' If the branch table is empty the four text boxes keep what they showed; otherwise
            ' each DBNull column is shown as an empty string.
            If m_dSetOficinaBanco.Tables(TABLA_OFICINABANCO).Rows.Count > 0 Then
                drOficinaBanco = m_dSetOficinaBanco.Tables(TABLA_OFICINABANCO).Rows(0)
                If Not IsDBNull(drOficinaBanco.Item(CAMPO_NIF)) Then
                    m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.Text = CStr(drOficinaBanco.Item(CAMPO_NIF))
                Else
                    m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.Text = ""
                End If

                If Not IsDBNull(drOficinaBanco.Item(CAMPO_OBSERVACIONES)) Then
                    m_frmMeFormFichaOficinaBanco.WinTextBoxObservaciones.Text = CStr(drOficinaBanco.Item(CAMPO_OBSERVACIONES))
                Else
                    m_frmMeFormFichaOficinaBanco.WinTextBoxObservaciones.Text = ""
                End If

                If Not IsDBNull(drOficinaBanco.Item(CAMPO_NOMBRE)) Then
                    m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Text = CStr(drOficinaBanco.Item(CAMPO_NOMBRE))
                Else
                    m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Text = ""
                End If

                If Not IsDBNull(drOficinaBanco.Item(CAMPO_CODIGO)) Then
                    m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Text = CStr(drOficinaBanco.Item(CAMPO_CODIGO))
                Else
                    m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Text = ""
                End If

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            drOficinaBanco = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fetches addresses, phones and mails in ResourcesPool.ActualLanguage, which is why
    ''' ChangeLanguage refetches them rather than only rebinding.
    ''' </summary>
    Private Sub CargarDataSetDomTelMails()
        Dim mgrOrganismos As Organismo
        Try
            mgrOrganismos = New Organismo
            m_dSetDomTelMails = mgrOrganismos.GetDomTelMails(m_frmMeFormFichaOficinaBanco.IdEntidad, ResourcesPool.ActualLanguage)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            mgrOrganismos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Binds each list view to its table by name; the three names must match the tables
    ''' GetDomTelMails returns.
    ''' </summary>
    Private Sub CargarDataSetDomTelMailEnControles()
        Try
            m_frmMeFormFichaOficinaBanco.WinListViewDomicilios.Bind(m_dSetDomTelMails, "Domicilios")
            m_frmMeFormFichaOficinaBanco.WinListViewDomicilios.Refresh()

            m_frmMeFormFichaOficinaBanco.WinListViewTelefonos.Bind(m_dSetDomTelMails, "Telefonos")
            m_frmMeFormFichaOficinaBanco.WinListViewTelefonos.Refresh()

            m_frmMeFormFichaOficinaBanco.WinListViewMails.Bind(m_dSetDomTelMails, "Mails")
            m_frmMeFormFichaOficinaBanco.WinListViewMails.Refresh()

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Guardar"

    ''' <summary>
    ''' Compares the trimmed screen values of name, code and observations with the stored row; the
    ''' ElseIf chain stops at the first difference, since one is enough to write all three. A DBNull
    ''' observation counts as unchanged only while the box is blank: stored DBNull with box "  "
    ''' trims to "" and gives no change, while box "nota" gives a change. With no change the
    ''' function returns True without calling the data layer.
    ''' </summary>
    Private Function GuardarCambios() As Boolean
        Dim bSeHanHecoCambios As Boolean
        Dim drOficinaBanco As DataRow

        Try
            ' Takes the row from the first table, so OficinaBancos must be the dataset's first
            ' table.
            drOficinaBanco = m_dSetOficinaBanco.Tables(0).Rows(0)
            If m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Text.Trim() <> drOficinaBanco.Item(CAMPO_NOMBRE) Then
                bSeHanHecoCambios = True
            ElseIf m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Text.Trim() <> drOficinaBanco.Item(CAMPO_CODIGO) Then
                bSeHanHecoCambios = True
            ElseIf IsDBNull(drOficinaBanco.Item(CAMPO_OBSERVACIONES)) Then
                If m_frmMeFormFichaOficinaBanco.WinTextBoxObservaciones.Text.Trim() <> "" Then bSeHanHecoCambios = True
            ElseIf m_frmMeFormFichaOficinaBanco.WinTextBoxObservaciones.Text.Trim() <> drOficinaBanco.Item(CAMPO_OBSERVACIONES) Then
                bSeHanHecoCambios = True
            End If

            If bSeHanHecoCambios Then

                drOficinaBanco.Item(CAMPO_NOMBRE) = m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Text.Trim()
                drOficinaBanco.Item(CAMPO_OBSERVACIONES) = m_frmMeFormFichaOficinaBanco.WinTextBoxObservaciones.Text.Trim()
                drOficinaBanco.Item(CAMPO_CODIGO) = m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Text.Trim()
                ' The organism type is written on every update, whether or not it differed.
                drOficinaBanco.Item(CAMPO_TIPO_ORGANISMO) = TiposOrganismos.OficinaBanco
                Dim objOficinaBanco As New OficinaBanco()
                ' The whole dataset is sent with both ids. AcceptChanges on success makes the new
                ' values the reference for the next comparison and for Cancel; on failure
                ' RejectChanges restores the loaded values and the function ends without a Return,
                ' so it yields False.
                If objOficinaBanco.UpdateOficinaBanco(m_frmMeFormFichaOficinaBanco.IdEntidad, m_frmMeFormFichaOficinaBanco.IdBanco, m_dSetOficinaBanco, EstadoDeUsuario.UsuarioConectado) Then
                    m_dSetOficinaBanco.AcceptChanges()
                    Return True
                Else
                    m_dSetOficinaBanco.RejectChanges()
                End If

            Else
                Return True

            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            drOficinaBanco = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a one-row OficinaBancos table by hand, inserts it, and on success turns the form into
    ''' the view of a stored branch. The array is declared with upper bound 5, giving six slots, and
    ''' columns are added in the same order because Rows.Add assigns the values by position.
    ''' </summary>
    Private Function GuardarNuevoOficinaBanco() As Boolean
        Dim dtOficinaBanco As DataTable
        Dim rwNuevoOficinaBanco(5) As Object
        Dim intIdNuevoOficinaBanco As Integer

        Try

            dtOficinaBanco = New DataTable(TABLA_OFICINABANCO)

            dtOficinaBanco.Columns.Add(CAMPO_ID_ENTIDAD, Type.GetType("System.Int64"))
            ' Zero is a placeholder; the id returned by InsertOficinaBanco overwrites it after a
            ' successful insert.
            rwNuevoOficinaBanco(0) = 0

            dtOficinaBanco.Columns.Add(CAMPO_NIF, Type.GetType("System.String"))
            rwNuevoOficinaBanco(1) = m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.Text.Trim

            dtOficinaBanco.Columns.Add(CAMPO_OBSERVACIONES, Type.GetType("System.String"))
            rwNuevoOficinaBanco(2) = m_frmMeFormFichaOficinaBanco.WinTextBoxObservaciones.Text.Trim

            dtOficinaBanco.Columns.Add(CAMPO_NOMBRE, Type.GetType("System.String"))
            rwNuevoOficinaBanco(3) = m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Text.Trim

            dtOficinaBanco.Columns.Add(CAMPO_TIPO_ORGANISMO, Type.GetType("System.Int64"))
            rwNuevoOficinaBanco(4) = CInt(TiposOrganismos.OficinaBanco)

            dtOficinaBanco.Columns.Add(CAMPO_CODIGO, Type.GetType("System.String"))
            rwNuevoOficinaBanco(5) = m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Text.Trim


            dtOficinaBanco.Rows.Add(rwNuevoOficinaBanco)

            ' The loaded dataset is replaced by one holding only the OficinaBancos table; a
            ' Nombre_Banco table built from the bank name on screen is added once the insert succeeds.
            m_dSetOficinaBanco = New DataSet(TABLA_OFICINABANCO)
            m_dSetOficinaBanco.Tables.Add(dtOficinaBanco)

            Dim objNuevoOficinaBanco As New OficinaBanco
            ' The bank id comes from the form's IdBanco, filled by CargarDataSetOficinaBanco
            ' during load.
            intIdNuevoOficinaBanco = objNuevoOficinaBanco.InsertOficinaBanco(m_dSetOficinaBanco, EstadoDeUsuario.UsuarioConectado, m_frmMeFormFichaOficinaBanco.IdBanco)

            ' InsertOficinaBanco signals failure with -1. On failure the dataset is dropped
            ' and IdEntidad set to -1.
            If Not intIdNuevoOficinaBanco = -1 Then
                ' Storing the new id and adding a Nombre_Banco table built from textBanco gives
                ' the dataset the shape CargarDataSetOficinaBancoEnControles and GuardarCambios
                ' expect, so Cancel and later edits work without a reload. AcceptChanges marks
                ' both rows unchanged.
                m_dSetOficinaBanco.Tables(0).Rows(0).Item(CAMPO_ID_ENTIDAD) = intIdNuevoOficinaBanco
                Dim dtNombreBanco As New DataTable("Nombre_Banco")
                dtNombreBanco.Columns.Add("nombre", Type.GetType("System.String"))
                dtNombreBanco.Rows.Add(New Object() {m_frmMeFormFichaOficinaBanco.textBanco.Text})
                m_dSetOficinaBanco.Tables.Add(dtNombreBanco)
                m_dSetOficinaBanco.AcceptChanges()
                ' IdEntidad is set before EstablecerPropiedadesFormulario so FormId takes the new
                ' id; a returned id of 57 gives FormId "Oficina57". The contact lists are not
                ' loaded here.
                m_frmMeFormFichaOficinaBanco.IdEntidad = intIdNuevoOficinaBanco
                EstablecerPropiedadesFormulario("existente")
                Return True
            Else
                m_dSetOficinaBanco.RejectChanges()
                m_dSetOficinaBanco.Dispose()
                m_dSetOficinaBanco = Nothing
                ' The function then reaches its end without a Return and yields False.
                m_frmMeFormFichaOficinaBanco.IdEntidad = -1
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

#Region "Limpieza"

    ''' <summary>
    ''' Sets IdEntidad to -1 first, so from here on the form is treated as an unsaved branch. List
    ''' items are cleared directly, without rebinding, and the form is put in edit mode with the NIF
    ''' box enabled for entry.
    ''' </summary>
    Private Sub LimpiarControles()
        Try
            '>>Refrescar la vista y poner a cador los controles
            m_frmMeFormFichaOficinaBanco.IdEntidad = -1
            m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.Text = ""
            m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.Enabled = True
            m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Text = ""
            m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Text = ""
            m_frmMeFormFichaOficinaBanco.WinTextBoxObservaciones.Text = ""
            m_frmMeFormFichaOficinaBanco.WinListViewDomicilios.Items.Clear()
            m_frmMeFormFichaOficinaBanco.WinListViewTelefonos.Items.Clear()
            m_frmMeFormFichaOficinaBanco.WinListViewMails.Items.Clear()
            m_frmMeFormFichaOficinaBanco.SuspendLayout()
            m_frmMeFormFichaOficinaBanco.ChangeDisplayMode(DisplayModes.Edit)
            m_frmMeFormFichaOficinaBanco.ResumeLayout()
            m_frmMeFormFichaOficinaBanco.WinRoundPanel1.Enabled = True
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Drops both datasets so nothing of the previous branch survives; until the next insert,
    ''' m_dSetOficinaBanco is Nothing.
    ''' </summary>
    Private Sub LimpiarVariables()
        Try
            'Liberamos Memoria
            m_dSetOficinaBanco = Nothing
            m_dSetDomTelMails = Nothing
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

#Region "Cambios de idioma"

    ''' <summary>
    ''' For a stored branch, refills the screen text and refetches the contact lists only when a
    ''' contacts dataset exists and at least one list shows items, since their texts come in the
    ''' active language. The title is rebuilt last from the refreshed controls; an unsaved branch
    ''' only gets the localized "nuevo" title.
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            If m_frmMeFormFichaOficinaBanco.IdEntidad <> -1 Then
                CargarDataSetOficinaBancoEnControles()

                If Not m_dSetDomTelMails Is Nothing Then
                    If m_frmMeFormFichaOficinaBanco.WinListViewDomicilios.Items.Count > 0 OrElse m_frmMeFormFichaOficinaBanco.WinListViewTelefonos.Items.Count > 0 OrElse m_frmMeFormFichaOficinaBanco.WinListViewMails.Items.Count > 0 Then
                        CargarDataSetDomTelMails()
                        CargarDataSetDomTelMailEnControles()
                    End If
                End If

                If Not m_dSetOficinaBanco Is Nothing Then EstablecerPropiedadesFormulario("existente")

            Else
                EstablecerPropiedadesFormulario("nuevo")

            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Called before both the update and the insert; a False result leaves the form unchanged apart
    ''' from the message and the focus.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        'Comprueba campos obligatrios
        Try
            ' Tests the trimmed text, as the save methods trim. Fields are checked in the
            ' order NIF, name, code, and only the first empty one is reported and focused. In
            ' that case the function returns False.
            If m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.Text.Trim <> "" Then
                If m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Text.Trim <> "" Then
                    If m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Text.Trim <> "" Then
                        Return True
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextCodigoObligatorio"))
                        m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Focus()
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirNombre"))
                    m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Focus()
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirNif"))
                m_frmMeFormFichaOficinaBanco.WinTextBoxNIF.Focus()
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sets the captions by mode; any value other than "nuevo" or "existente" changes nothing. For
    ''' "existente", with bank text "BN", name "Centro" and code "0042", the title becomes "BN -
    ''' Centro" and the window text the localized TextOficina word plus " 0042"; FormId becomes
    ''' "Oficina" followed by IdEntidad.
    ''' </summary>
    Private Sub EstablecerPropiedadesFormulario(ByVal sTipo As String)
        Try
            Select Case sTipo
                Case "nuevo"
                    m_frmMeFormFichaOficinaBanco.EstablecerTitulo(ResourcesPool.GetString("TextNuevaOficina"))
                    m_frmMeFormFichaOficinaBanco.Text = ResourcesPool.GetString("TextNuevaOficina")
                    ' Only the new-branch case puts the bank label in view mode.
                    m_frmMeFormFichaOficinaBanco.WinLabelBanco.ChangeDisplayMode(DisplayModes.View)

                Case "existente"
                    m_frmMeFormFichaOficinaBanco.EstablecerTitulo(m_frmMeFormFichaOficinaBanco.textBanco.Text + " - " + m_frmMeFormFichaOficinaBanco.WinTextBoxNombre.Text)
                    m_frmMeFormFichaOficinaBanco.Text = (ResourcesPool.GetString("TextOficina") + " " + m_frmMeFormFichaOficinaBanco.WinTextBoxCodigo.Text)
                    m_frmMeFormFichaOficinaBanco.FormId = "Oficina" & m_frmMeFormFichaOficinaBanco.IdEntidad

            End Select

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


End Class
