' Drives the school record form: it loads a school, its branches and its addresses, phones and
' mails from server-side entity classes into DataSets, binds them to the form's controls, and
' writes edits back through update or insert calls. The form's IdEntidad is the shared state that
' selects every path: -1 marks an unsaved record (edit mode, no branch creation, Cancel closes the
' form), while a stored id gives view mode with the NIF locked. Loading must fill the DataSets
' before the ...EnControles methods bind them, and the name and code boxes must be filled before
' the form title is built from them. Accept validates required fields, then updates or inserts,
' and branch windows are opened by raising FormShow with a new FormFichaDelegacion. Each method
' logs unexpected exceptions remotely and rethrows them as LogSavedException.
Option Explicit On

Imports SolteVan.ComponentesDeServidor.Entidades
Imports Gui.Forms
Imports Gui
Imports SolteVan.ComponentesDeServidor.Constantes

''' <summary>
''' Clase que realiza la lógica de la GUI de la ficha Colegio
''' </summary>

Public Class FormFichaColegioCode

#Region "Declaraciones"
    ''' <summary>
    ''' Form whose controls and IdEntidad this class reads and writes; set in the constructor and
    ''' cleared only when Cancel closes the form of an unsaved record.
    ''' </summary>
    Private m_frmMeFormFichaColegio As FormFichaColegio
    ''' <summary>
    ''' Single-row school DataSet whose values stay as loaded or last accepted, so Cancel and a
    ''' failed save can restore the text boxes from it; Nothing until loaded or inserted, and again
    ''' after MenuNuevo.
    ''' </summary>
    Private m_dSetColegio As DataSet

    ''' <summary>
    ''' Branch DataSet bound to WinListViewDelegaciones; the double-click handler maps a list item's
    ''' position to a row of its "Delegaciones" table, so both must keep the same order. Friend, so
    ''' other code in the assembly can read it.
    ''' </summary>
    Friend m_dSetDelegaciones As DataSet
    ''' <summary>
    ''' m_dSetDomTelMails holds the "Domicilios", "Telefonos" and "Mails" tables fetched for the
    ''' current language, and is the source checked by ChangeLanguage.
    ''' </summary>
    Private m_dSetDomTelMails, m_dSetTipos As DataSet

    ''' <summary>
    ''' Column and table names must match those in the DataSets returned by Colegio;
    ''' GuardarNuevoColegio builds its own table with exactly these names, and TABLA_COLEGIO also
    ''' prefixes the FormId.
    ''' </summary>
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad", _
                  CAMPO_NIF As String = "Nif", _
                  CAMPO_OBSERVACIONES As String = "Observaciones", _
                  CAMPO_NOMBRE As String = "Nombre", _
                  CAMPO_TIPO_ORGANISMO As String = "Id_Tipo_Organismo", _
                  CAMPO_CODIGO As String = "Codigo_Colegio", _
                  TABLA_COLEGIO As String = "Colegio", _
                  TABLA_DELEGACIONES As String = "Delegaciones"
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <param name="frmFormFichaColegio">El formulario con el que actua la clase</param>
    Public Sub New(ByRef frmFormFichaColegio As FormFichaColegio)
        ' Error pattern used by each method: a LogSavedException passes through unchanged because
        ' it is already logged, while any other exception is written to the remote log once and
        ' replaced by LogSavedException, so callers only see that type and nothing is logged
        ' twice.
        Try
            m_frmMeFormFichaColegio = frmFormFichaColegio
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Métodos de eventos"

    ''' <summary>
    ''' Raised to hand a child form to whatever handles this event; every call in this class passes
    ''' False for bTieneHijos.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Menú Nueva delegación
    ''' </summary>
    Friend Sub MenuNuevaDelegacion()
        Try
            Dim frmFormFichaDelegacion As FormFichaDelegacion
            ' The new branch form gets no id of its own, only the school id; the menu item is
            ' disabled while the school is unsaved (Load) and enabled by Accept only after it is
            ' stored.
            frmFormFichaDelegacion = New FormFichaDelegacion
            frmFormFichaDelegacion.IdColegio = m_frmMeFormFichaColegio.IdEntidad
            RaiseEvent FormShow(frmFormFichaDelegacion, False)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Doble clic sobre un elemento de la lista de Delegaciones
    ''' </summary>
    Friend Sub WinListViewDelegaciones_ItemDblClick()
        Try
            Dim iIdDelegacion As Integer
            Dim frmFormFichaDelegacion As FormFichaDelegacion
            ' Gets the branch id by using the first selected item's position as a row index, e.g.
            ' the third item (Index 2) reads row 2's Id_Entidad; with nothing selected
            ' SelectedItems(0) throws, which ends up logged and rethrown as LogSavedException.
            iIdDelegacion = CInt(m_dSetDelegaciones.Tables(TABLA_DELEGACIONES).Rows(m_frmMeFormFichaColegio.WinListViewDelegaciones.SelectedItems(0).Index).Item(CAMPO_ID_ENTIDAD))
            frmFormFichaDelegacion = New FormFichaDelegacion(iIdDelegacion)
            ' The opened branch form also carries this school's id, the same as for a new branch.
            frmFormFichaDelegacion.IdColegio = m_frmMeFormFichaColegio.IdEntidad
            RaiseEvent FormShow(frmFormFichaDelegacion, False)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Carga de la ficha
    ''' </summary>
    Friend Sub FormFichaColegio_Load()
        Try
            ' Parametrizando datasets
            If m_frmMeFormFichaColegio.IdEntidad <> -1 Then

                ' Cargamos colegio, delegaciones, domicilios, teléfonos y mails
                CargarDataSetColegio()
                ' All three DataSets are fetched before any binding, since the ...EnControles
                ' calls below read these fields and fail on Nothing.
                CargarDataSetDelegaciones()
                CargarDataSetDomTelMails()

                ' Pasamos los datos a los controles
                CargarDataSetColegioEnControles()
                ' The school boxes are filled first because
                ' EstablecerPropiedadesFormulario("existente") further down builds the title from
                ' the name box and the caption from the code box.
                CargarDatasetDelegacionesEnControles()
                CargarDataSetDomTelMailEnControles()

                ' No se modifica la clave primaria de la tabla Colegio
                m_frmMeFormFichaColegio.WinTextBoxNIF.Enabled = False

                ' SuspendLayout and ResumeLayout bracket the mode change so the controls are laid
                ' out once; View mode keeps a stored record read-only until MenuEditarDatosColegio
                ' switches it.
                m_frmMeFormFichaColegio.SuspendLayout()
                m_frmMeFormFichaColegio.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormFichaColegio.ResumeLayout()

                ' Modificamos el formulario con cierta información
                EstablecerPropiedadesFormulario("existente")
            Else

                ' Modificamos el formulario con cierta información
                EstablecerPropiedadesFormulario("nuevo")

                ' Habilitamos todos los controles
                m_frmMeFormFichaColegio.WinRoundPanel1.Enabled = True

                ' Impedimos añadir delegaciones
                m_frmMeFormFichaColegio.WinMenuNuevaDelegacion.Enabled = False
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

#Region "Menú"

    ''' <summary>
    ''' Permitir escritura sobre la fila de Colegio
    ''' </summary>
    Friend Sub MenuEditarDatosColegio()
        Try
            ' Only a stored record can be edited; an unsaved one (IdEntidad -1) gets the
            ' TextCondicionEditarColegio message instead.
            If m_frmMeFormFichaColegio.IdEntidad <> -1 Then
                m_frmMeFormFichaColegio.SuspendLayout()
                m_frmMeFormFichaColegio.ChangeDisplayMode(Gui.DisplayModes.Edit)
                ' The NIF box is switched to edit mode like the rest and then disabled, so it
                ' matches the other fields in look but its value, the key, cannot change.
                m_frmMeFormFichaColegio.WinTextBoxNIF.ChangeDisplayMode(Gui.DisplayModes.Edit)
                ' No se modifica la clave primaria de la tabla Colegio
                m_frmMeFormFichaColegio.WinTextBoxNIF.Enabled = False
                m_frmMeFormFichaColegio.ResumeLayout()
                ' Enabling WinRoundPanel1 opens the fields for input; Accept after a successful
                ' save, and Cancel, disable it again.
                m_frmMeFormFichaColegio.WinRoundPanel1.Enabled = True
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextCondicionEditarColegio"))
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
    ''' Menu Editar Domicilios
    ''' </summary>
    Friend Sub MenuEditarDirecciones()
        Dim ConfiguracionABMs As ConfiguracionABMs

        Try
            If m_frmMeFormFichaColegio.IdEntidad <> -1 Then
                ' Helper built on the form's TablesManager1; ABMDomicilios takes the id as a
                ' string plus the Colegio grouping type and returns True when the list changed.
                ConfiguracionABMs = New ConfiguracionABMs(m_frmMeFormFichaColegio.TablesManager1)
                If ConfiguracionABMs.ABMDomicilios(CStr(m_frmMeFormFichaColegio.IdEntidad), AgrupadoresTipos.Colegio) Then
                    ' Un domicilio ha sido creado ó eliminado. Se recarga la vista de domicilios
                    CargarDataSetDomTelMails()
                    ' Addresses, phones and mails share one DataSet, so all three lists are
                    ' refetched and rebound even when only one kind changed.
                    CargarDataSetDomTelMailEnControles()

                End If
                ConfiguracionABMs = Nothing
            Else
                ' Same TextCondicionEditar message is used by the phone and mail menus for an
                ' unsaved record.
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextCondicionEditar"))
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Permtir a la edición de telefonos
    ''' </summary>
    Friend Sub MenuEditarTelefonos()
        Dim ConfiguracionABMs As ConfiguracionABMs

        Try
            If m_frmMeFormFichaColegio.IdEntidad <> -1 Then
                ConfiguracionABMs = New ConfiguracionABMs(m_frmMeFormFichaColegio.TablesManager1)
                ' Same flow as MenuEditarDirecciones, but ABMTelefonos takes only the id, with no
                ' grouping type.
                If ConfiguracionABMs.ABMTelefonos(CStr(m_frmMeFormFichaColegio.IdEntidad)) Then
                    ' Un telefono ha sido creado ó eliminado. Se recarga la vista de telefonos
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                ConfiguracionABMs = Nothing
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextCondicionEditar"))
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
    ''' Menú que permite editar los mails
    ''' </summary>
    Friend Sub MenuEditarMails()
        Dim ConfiguracionABMs As ConfiguracionABMs

        Try
            If m_frmMeFormFichaColegio.IdEntidad <> -1 Then
                ConfiguracionABMs = New ConfiguracionABMs(m_frmMeFormFichaColegio.TablesManager1)
                ' Same flow again for mails; a True result refetches the shared DataSet and
                ' rebinds all three lists.
                If ConfiguracionABMs.ABMMails(CStr(m_frmMeFormFichaColegio.IdEntidad)) Then
                    ' Un mail ha sido creado ó eliminado. Se recarga la vista de mails
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                ConfiguracionABMs = Nothing
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextCondicionEditar"))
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
    ''' Deja a la ficha preparada para la introducción de un nuevo colegio
    ''' </summary>
    Friend Sub MenuNuevo()
        Try
            ' Controls are cleared first, which also sets IdEntidad to -1; then the DataSets are
            ' dropped, so later Accept, Cancel and ChangeLanguage treat the form as a new record.
            LimpiarControles()
            LimpiarVariables()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Deshace los cambios y recarga de la base de datos
    ''' </summary>
    Friend Sub MenuRefrescar()
        Try
            ' Refetches and rebinds the branches and the addresses, phones and mails; the school
            ' DataSet and its text boxes are left as they are.
            CargarDataSetDelegaciones()
            CargarDatasetDelegacionesEnControles()
            CargarDataSetDomTelMails()
            CargarDataSetDomTelMailEnControles()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Botones"

    ''' <summary>
    ''' Evento Click del botón Aceptar
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Try
            Dim bRes, bRes2 As Boolean
            ' Both paths check the required fields before saving; after either path the new-branch
            ' menu item is enabled only when the record is stored.
            If m_frmMeFormFichaColegio.IdEntidad <> -1 Then
                ' When validation fails, ComprobarCamposObligatorios has already shown its message
                ' and the form stays in edit mode for correction.
                bRes = ComprobarCamposObligatorios()
                If bRes Then
                    ' GuardarCambios also returns True when nothing differs, so an unchanged
                    ' Accept still returns the form to view mode.
                    bRes2 = GuardarCambios()
                    If bRes2 Then
                        ' Si se ha podido guardar en el servidor
                        m_frmMeFormFichaColegio.SuspendLayout()
                        m_frmMeFormFichaColegio.ChangeDisplayMode(Gui.DisplayModes.View)
                        m_frmMeFormFichaColegio.ResumeLayout()
                        ' Disabling the panel locks the fields again now that the stored values
                        ' match the boxes.
                        m_frmMeFormFichaColegio.WinRoundPanel1.Enabled = False
                    Else
                        ' Si no se ha podido guardar en el servidor
                        WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
                        ' GuardarCambios rejected the row changes on failure, so this puts the
                        ' stored values back into the text boxes.
                        CargarDataSetColegioEnControles()
                    End If
                End If
            Else
                bRes2 = ComprobarCamposObligatorios()
                If bRes2 Then
                    ' On success GuardarNuevoColegio has already stored the new id in IdEntidad
                    ' and set the title, which lets the final line enable the branch menu.
                    bRes = GuardarNuevoColegio()
                    If bRes Then
                        ' Si se ha podido guardar en el servidor
                        m_frmMeFormFichaColegio.SuspendLayout()
                        m_frmMeFormFichaColegio.ChangeDisplayMode(Gui.DisplayModes.View)
                        m_frmMeFormFichaColegio.ResumeLayout()
                        m_frmMeFormFichaColegio.WinRoundPanel1.Enabled = False
                    Else
                        ' Si no se ha podido guardar en el servidor
                        WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
                    End If
                End If
            End If

            ' Permitimos el acceso a insertar nuevas delegaciones
            m_frmMeFormFichaColegio.WinMenuNuevaDelegacion.Enabled = (m_frmMeFormFichaColegio.IdEntidad <> -1)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' Evento click del botón Cancelar
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Try
            ' Stored record: edits are discarded by reloading the boxes from m_dSetColegio, whose
            ' row only changes on a successful save.
            If m_frmMeFormFichaColegio.IdEntidad <> -1 Then
                CargarDataSetColegioEnControles()
                m_frmMeFormFichaColegio.SuspendLayout()
                m_frmMeFormFichaColegio.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormFichaColegio.ResumeLayout()
                m_frmMeFormFichaColegio.WinRoundPanel1.Enabled = False
            Else
                ' Unsaved record: there is nothing to restore, so the form is closed and disposed
                ' and the reference cleared; this instance then has no form to act on.
                m_frmMeFormFichaColegio.Close()
                m_frmMeFormFichaColegio.Dispose()
                m_frmMeFormFichaColegio = Nothing
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Evento que se ha de realizar para actualizar la ficha si se cambia el idioma
    ''' </summary>
    Friend Sub ChangeLanguage()
        Try
            ' Rebuilds the language-dependent texts after a language switch; the school boxes are
            ' refilled from the DataSet first.
            If m_frmMeFormFichaColegio.IdEntidad <> -1 Then
                ' El colegio existe

                ' Ficha Colegio
                CargarDataSetColegioEnControles()

                ' Se recarga el Dataset de Domicilios, Telefonos y Mails si han sido cargados anteriormente
                If m_dSetDomTelMails IsNot Nothing Then
                    ' Refetches only if at least one of the three lists has items; GetDomTelMails
                    ' takes the current language, so the rows come back with texts in the new
                    ' language, while all-empty lists skip the server call.
                    If Not (m_frmMeFormFichaColegio.WinListViewDomicilios.Items.Count = 0 AndAlso m_frmMeFormFichaColegio.WinListViewTelefonos.Items.Count = 0 AndAlso m_frmMeFormFichaColegio.WinListViewMails.Items.Count = 0) Then
                        CargarDataSetDomTelMails()
                        CargarDataSetDomTelMailEnControles()
                    End If
                End If


                ' Modificamos el formulario con cierta información
                If m_dSetColegio IsNot Nothing Then
                    ' Title and caption use resource strings and are rebuilt here, but only when a
                    ' school DataSet is held.
                    EstablecerPropiedadesFormulario("existente")
                End If
            Else
                ' Modificamos el formulario con cierta información
                EstablecerPropiedadesFormulario("nuevo")
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Carga de datos en el Dataset de Colegio
    ''' </summary>
    Private Sub CargarDataSetColegio()
        Dim colegio As Colegio = Nothing
        Try
            colegio = New Colegio()

            m_dSetColegio = New DataSet(TABLA_COLEGIO)

            ' The DataSet returned by GetColegio becomes m_dSetColegio; later code reads its
            ' "Colegio" table by name and its first table by index, expecting one row.
            m_dSetColegio = colegio.GetColegio(m_frmMeFormFichaColegio.IdEntidad)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If colegio IsNot Nothing Then
                colegio = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Carga de datos en los contoles referidos a Colegio
    ''' </summary>
    Private Sub CargarDataSetColegioEnControles()
        Dim drFila As DataRow

        Try
            ' Only the first row is read; an empty table throws here and surfaces as
            ' LogSavedException.
            drFila = m_dSetColegio.Tables(TABLA_COLEGIO).Rows(0)

            ' A DBNull column is shown as an empty string; the same rule applies to all four
            ' boxes.
            If (Not (IsDBNull(drFila.Item(CAMPO_NIF)))) Then
                m_frmMeFormFichaColegio.WinTextBoxNIF.Text = CStr(drFila.Item(CAMPO_NIF))
            Else
                m_frmMeFormFichaColegio.WinTextBoxNIF.Text = ""
            End If

            If (Not (IsDBNull(drFila.Item(CAMPO_OBSERVACIONES)))) Then
                m_frmMeFormFichaColegio.WinTextBoxObservaciones.Text = CStr(drFila.Item(CAMPO_OBSERVACIONES))
            Else
                m_frmMeFormFichaColegio.WinTextBoxObservaciones.Text = ""
            End If

            If (Not (IsDBNull(drFila.Item(CAMPO_NOMBRE)))) Then
                m_frmMeFormFichaColegio.WinTextBoxNombre.Text = CStr(drFila.Item(CAMPO_NOMBRE))
            Else
                m_frmMeFormFichaColegio.WinTextBoxNombre.Text = ""
            End If

            If (Not (IsDBNull(drFila.Item(CAMPO_CODIGO)))) Then
                m_frmMeFormFichaColegio.WinTextBoxCodigo.Text = CStr(drFila.Item(CAMPO_CODIGO))
            Else
                m_frmMeFormFichaColegio.WinTextBoxCodigo.Text = ""
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            drFila = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Carga de datos en el Dataset de Delegaciones
    ''' </summary>
    Private Sub CargarDataSetDelegaciones()
        Dim colegio As Colegio

        Try
            colegio = New Colegio()
            ' Fetched by the school id and bound by CargarDatasetDelegacionesEnControles; both
            ' Load and MenuRefrescar call them in that order.
            m_dSetDelegaciones = colegio.GetDelegacionesColegio(m_frmMeFormFichaColegio.IdEntidad)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            colegio = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Carga de datos del Dataset de Delegaciones en el control
    ''' </summary>
    Private Sub CargarDatasetDelegacionesEnControles()
        Try
            ' Bind takes the DataSet plus a table name; the double-click handler indexes this same
            ' table by list position.
            m_frmMeFormFichaColegio.WinListViewDelegaciones.Bind(m_dSetDelegaciones, TABLA_DELEGACIONES)
            m_frmMeFormFichaColegio.WinListViewDelegaciones.Refresh()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Carga de datos en el Dataset de domicilios, telefonos y mails
    ''' </summary>
    Private Sub CargarDataSetDomTelMails()
        Dim organismo As Organismo

        Try
            organismo = New Organismo
            ' The language goes in as the integer value of ResourcesPool.ActualLanguage, so the
            ' fetched texts depend on the language active at call time.
            m_dSetDomTelMails = organismo.GetDomTelMails(m_frmMeFormFichaColegio.IdEntidad, CInt(Generic.Resources.ResourcesPool.ActualLanguage))
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            organismo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Carga de datos de domicilios, telefonos y mails en los controls listview
    ''' </summary>
    Private Sub CargarDataSetDomTelMailEnControles()
        Try
            ' These table names are literals rather than constants and must match the tables
            ' GetDomTelMails returns.
            m_frmMeFormFichaColegio.WinListViewDomicilios.Bind(m_dSetDomTelMails, "Domicilios")
            m_frmMeFormFichaColegio.WinListViewDomicilios.Refresh()

            m_frmMeFormFichaColegio.WinListViewTelefonos.Bind(m_dSetDomTelMails, "Telefonos")
            m_frmMeFormFichaColegio.WinListViewTelefonos.Refresh()

            m_frmMeFormFichaColegio.WinListViewMails.Bind(m_dSetDomTelMails, "Mails")
            m_frmMeFormFichaColegio.WinListViewMails.Refresh()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Guarda los cambios realizados en la ficha en el servidor
    ''' </summary>
    ''' <returns>True si todo el proceso ha ido bien, false en cualquier otro caso</returns>
    Private Function GuardarCambios() As Boolean
        Dim drFila As DataRow
        Dim bHayCambios, bGuardado As Boolean
        Dim colegio As Colegio
        Try
            ' The same row CargarDataSetColegioEnControles shows; this path is reached only for
            ' stored records, whose DataSet was loaded.
            drFila = m_dSetColegio.Tables(0).Rows(0)

            ' Change detection stops at the first difference, checking name, then code, then
            ' observations; NIF is locked in the form and not compared.
            If (m_frmMeFormFichaColegio.WinTextBoxNombre.Text.Trim <> drFila(CAMPO_NOMBRE)) Then
                bHayCambios = True

            ElseIf (m_frmMeFormFichaColegio.WinTextBoxCodigo.Text.Trim <> drFila(CAMPO_CODIGO)) Then
                bHayCambios = True

            Else
                ' Observations may be DBNull in storage, where an empty trimmed text counts as
                ' unchanged: DBNull with "  " gives no change, DBNull with "x" gives a change.
                If IsDBNull(drFila(CAMPO_OBSERVACIONES)) Then
                    If m_frmMeFormFichaColegio.WinTextBoxObservaciones.Text.Trim <> "" Then
                        bHayCambios = True
                    End If
                ElseIf (m_frmMeFormFichaColegio.WinTextBoxObservaciones.Text.Trim <> drFila(CAMPO_OBSERVACIONES)) Then
                    bHayCambios = True
                End If

            End If

            ' When anything differs, all three fields are written back trimmed, and the organism
            ' type is set to COLEGIO each time.
            If bHayCambios Then
                ' Se han producido cambios en la ficha de Colegio y se han de guardar
                drFila.Item(CAMPO_NOMBRE) = m_frmMeFormFichaColegio.WinTextBoxNombre.Text.Trim
                drFila.Item(CAMPO_OBSERVACIONES) = m_frmMeFormFichaColegio.WinTextBoxObservaciones.Text.Trim
                drFila.Item(CAMPO_CODIGO) = m_frmMeFormFichaColegio.WinTextBoxCodigo.Text.Trim

                drFila.Item(CAMPO_TIPO_ORGANISMO) = TiposOrganismos.COLEGIO

                colegio = New Colegio()

                ' The whole DataSet is sent together with the id and the connected-user state;
                ' UpdateColegio reports success as a Boolean.
                bGuardado = colegio.UpdateColegio(m_frmMeFormFichaColegio.IdEntidad, _
                                             m_dSetColegio, _
                                             EstadoDeUsuario.UsuarioConectado)

                If bGuardado Then
                    ' AcceptChanges makes the edited values the new originals; RejectChanges on
                    ' failure restores the loaded values, which the caller then repaints into the
                    ' boxes.
                    m_dSetColegio.AcceptChanges()
                    Return True
                Else
                    m_dSetColegio.RejectChanges()
                    Return False
                End If

            Else
                ' No se han producido cambios en la ficha de colegio
                Return True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            drFila = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Guardar los datos asociados a un nuevo colegio
    ''' </summary>
    ''' <returns>true si todo ha ido bien, false en cualquier otro caso</returns>
    Private Function GuardarNuevoColegio() As Boolean
        Dim dtDataTable As DataTable
        Dim iIdEntidad As Integer
        Dim colegio As Colegio
        ' Six slots, one per column added below and in the same order, since Rows.Add maps array
        ' positions to columns.
        Dim aValores(0 To 5) As Object

        Try
            dtDataTable = New DataTable(TABLA_COLEGIO)
            dtDataTable.Columns.Add(CAMPO_ID_ENTIDAD, Type.GetType("System.Int64"))
            ' Placeholder id 0; the real id returned by InsertColegio overwrites it after a
            ' successful insert.
            aValores(0) = 0
            dtDataTable.Columns.Add(CAMPO_NIF, Type.GetType("System.String"))
            aValores(1) = m_frmMeFormFichaColegio.WinTextBoxNIF.Text.Trim
            dtDataTable.Columns.Add(CAMPO_OBSERVACIONES, Type.GetType("System.String"))
            aValores(2) = m_frmMeFormFichaColegio.WinTextBoxObservaciones.Text.Trim
            dtDataTable.Columns.Add(CAMPO_NOMBRE, Type.GetType("System.String"))
            aValores(3) = m_frmMeFormFichaColegio.WinTextBoxNombre.Text.Trim
            dtDataTable.Columns.Add(CAMPO_TIPO_ORGANISMO, Type.GetType("System.Int64"))
            ' The enum is converted to Integer and Rows.Add stores it in the Int64 column.
            aValores(4) = CInt(TiposOrganismos.COLEGIO)
            dtDataTable.Columns.Add(CAMPO_CODIGO, Type.GetType("System.String"))
            aValores(5) = m_frmMeFormFichaColegio.WinTextBoxCodigo.Text.Trim

            dtDataTable.Rows.Add(aValores)

            ' DataSet and table are both named "Colegio", so later lookups by TABLA_COLEGIO and by
            ' index 0 both find this table.
            m_dSetColegio = New DataSet(TABLA_COLEGIO)
            m_dSetColegio.Tables.Add(dtDataTable)
            colegio = New Colegio()
            iIdEntidad = colegio.InsertColegio(m_dSetColegio, _
                                     EstadoDeUsuario.UsuarioConectado)
            ' InsertColegio returns -1 on failure, the same value IdEntidad uses for an unsaved
            ' record.
            If iIdEntidad <> -1 Then
                ' Ha ido bien
                m_dSetColegio.Tables(0).Rows(0).Item(CAMPO_ID_ENTIDAD) = iIdEntidad


                ' The id is written into the row and accepted, so the row looks like a loaded
                ' record that GuardarCambios can compare against; e.g. a returned 57 gives
                ' Id_Entidad 57, IdEntidad 57 and FormId "Colegio57".
                m_dSetColegio.AcceptChanges()

                ' IdEntidad is set before EstablecerPropiedadesFormulario because FormId is built
                ' from it.
                m_frmMeFormFichaColegio.IdEntidad = iIdEntidad
                ' Modificamos el formulario con cierta información
                EstablecerPropiedadesFormulario("existente")

                Return True
            Else
                ' No ha ido bien
                m_dSetColegio.RejectChanges()
                ' On failure the DataSet is discarded and IdEntidad kept at -1, so the form stays
                ' a new record and a later Accept retries the insert.
                m_dSetColegio.Dispose()
                m_dSetColegio = Nothing

                m_frmMeFormFichaColegio.IdEntidad = -1
                Return False
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Limpia todos los controles
    ''' </summary>
    Private Sub LimpiarControles()
        Try
            ' Setting -1 first marks the form as a new record for every later check.
            m_frmMeFormFichaColegio.IdEntidad = -1


            m_frmMeFormFichaColegio.WinTextBoxNIF.Text = ""
            ' NIF is re-enabled because only a new record may set it; Load and
            ' MenuEditarDatosColegio disable it for stored ones.
            m_frmMeFormFichaColegio.WinTextBoxNIF.Enabled = True

            m_frmMeFormFichaColegio.WinTextBoxCodigo.Text = ""
            m_frmMeFormFichaColegio.WinTextBoxNombre.Text = ""
            m_frmMeFormFichaColegio.WinTextBoxObservaciones.Text = ""

            m_frmMeFormFichaColegio.WinListViewDomicilios.Items.Clear()
            m_frmMeFormFichaColegio.WinListViewTelefonos.Items.Clear()
            m_frmMeFormFichaColegio.WinListViewMails.Items.Clear()
            ' Lists are emptied directly, not rebound, and their DataSets are then dropped by
            ' LimpiarVariables; ChangeLanguage's item-count check then sees all three address
            ' lists empty.
            m_frmMeFormFichaColegio.WinListViewDelegaciones.Items.Clear()

            m_frmMeFormFichaColegio.SuspendLayout()
            ' Edit mode plus the enabled panel let the user type a new school right away.
            m_frmMeFormFichaColegio.ChangeDisplayMode(DisplayModes.Edit)
            m_frmMeFormFichaColegio.ResumeLayout()
            m_frmMeFormFichaColegio.WinRoundPanel1.Enabled = True
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Limpia las variables a nulo
    ''' </summary>
    Private Sub LimpiarVariables()
        Try
            ' With these Nothing, ChangeLanguage skips the address reload and the "existente"
            ' title, and Accept takes the insert path since IdEntidad is already -1.
            m_dSetColegio = Nothing
            m_dSetDomTelMails = Nothing
            m_dSetDelegaciones = Nothing
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Comprueba que los campos obligatorios no se encuentren vacíos
    ''' </summary>
    ''' <returns>true si están cubiertos, false en cualquier otro caso</returns>
    Private Function ComprobarCamposObligatorios() As Boolean
        Try
            ' Checks NIF, then name, then code, and whitespace-only counts as empty; the first
            ' empty field gets its message and focus, and the function ends without Return, which
            ' gives False.
            If (m_frmMeFormFichaColegio.WinTextBoxNIF.Text.Trim <> "") Then
                If (m_frmMeFormFichaColegio.WinTextBoxNombre.Text.Trim <> "") Then
                    If (m_frmMeFormFichaColegio.WinTextBoxCodigo.Text.Trim <> "") Then
                        Return True
                    Else
                        WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextCodigoObligatorio"))
                        m_frmMeFormFichaColegio.WinTextBoxCodigo.Focus()
                    End If
                Else
                    WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextIntroducirNombre"))
                    m_frmMeFormFichaColegio.WinTextBoxNombre.Focus()
                End If
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextIntroducirNif"))
                m_frmMeFormFichaColegio.WinTextBoxNIF.Focus()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Establece el título, el texto y el id del formulario
    ''' </summary>
    ''' <param name="sTipo">Tipo:Existente o Nuevo</param>
    Private Sub EstablecerPropiedadesFormulario(ByVal sTipo As String)
        Try
            ' sTipo must be exactly "nuevo" or "existente" in lowercase; any other value changes
            ' nothing.
            Select Case sTipo
                Case "nuevo"
                    ' A new record gets the same resource text as title and caption, and its
                    ' FormId is left as it was.
                    m_frmMeFormFichaColegio.EstablecerTitulo(Generic.Resources.ResourcesPool.GetString("TextNuevoColegio"))
                    m_frmMeFormFichaColegio.Text = Generic.Resources.ResourcesPool.GetString("TextNuevoColegio")

                Case "existente"
                    ' Title comes from the name box and caption from the code box, so both must be
                    ' filled first; e.g. code "A12" with id 42 gives the TextColegio text followed
                    ' by " A12" and FormId "Colegio42".
                    m_frmMeFormFichaColegio.EstablecerTitulo(m_frmMeFormFichaColegio.WinTextBoxNombre.Text)
                    m_frmMeFormFichaColegio.Text = Generic.Resources.ResourcesPool.GetString("TextColegio") & " " & m_frmMeFormFichaColegio.WinTextBoxCodigo.Text
                    m_frmMeFormFichaColegio.FormId = TABLA_COLEGIO & CStr(m_frmMeFormFichaColegio.IdEntidad)

            End Select
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region

End Class
