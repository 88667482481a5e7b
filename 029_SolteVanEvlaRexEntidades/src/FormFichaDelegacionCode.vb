Imports System.Data.SqlClient

Imports SolteVan.ComponentesDeServidor.Constantes

Imports SolteVan.EvlaRex.Seguridad

Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad

Imports Generic.UtilityDatabase.BasicGenbdOperations
Imports Generic.Manager
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.UtilityForms

Imports Gui
Imports Gui.Forms

''' <summary>
''' Clase que contendrá la funcionalidad de la lógica.
''' </summary>
Public Class FormFichaDelegacionCode

    ''' <summary>
    ''' The form this class drives. It is set to Nothing after Cancel closes a new record's
    ''' form, so no call may follow that.
    ''' </summary>
    Private m_frmMeFormFichaDelegacion As FormFichaDelegacion

    ''' <summary>
    ''' Holds the table named Delegaciones, whose row 0 is the record shown. It is Nothing after
    ''' MenuNuevo or a failed insert.
    ''' </summary>
    Private m_dSetDelegacion As DataSet

    ''' <summary>
    ''' Holds the tables Domicilios, Telefonos and Mails for the three list views. It is
    ''' reloaded from the server after every edit dialog that reports success.
    ''' </summary>
    Private m_dSetDomTelMails As DataSet

    Private m_dSetTipos As DataSet
    'Nombres de las tablas y campos de productos
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    ''' <summary>
    ''' Column names must match those in the server dataset, because rows are read and written
    ''' by name.
    ''' </summary>
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const CAMPO_CODIGO As String = "Codigo_Delegacion"
    Private Const TABLA_DELEGACION As String = "Delegaciones"


    ''' <summary>
    ''' Constructor de la clase. Pasamos a la clase el Form por parámetro para que interactúe con él.
    ''' </summary>
    ''' <param name="frmFormFichaDelegacion">Formulario que interactúa con la clase.</param>
    Public Sub New(ByRef frmFormFichaDelegacion As FormFichaDelegacion)
        ' The form's IdEntidad must already be set when this object is built, because the form
        ' id below is derived from it.
        Try
            'Almacenamos el formulario
            m_frmMeFormFichaDelegacion = frmFormFichaDelegacion

            'En el caso de que se trate de Nuevo entidad introducimos en el Nombre del Formulario 0
            m_frmMeFormFichaDelegacion.FormId = "Delegacion" & m_frmMeFormFichaDelegacion.IdEntidad

        Catch ex As LogSavedException
            ' Exceptions already logged pass through unchanged, so each error reaches the
            ' remote log only once.
            Throw ex

        Catch ex As Exception
            ' Any other exception is logged here and replaced by LogSavedException, so callers
            ' only ever see LogSavedException from this class.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary><para>
    ''' Método llamado desde la sub Form_Load del Form.</para>
    ''' </summary>  
    Friend Sub FormFichaDelegacion_Load()
        ' IdEntidad -1 marks a record being created on opening. Any other value is loaded from
        ' the server.
        Try
            'Si recibimos un Delegacion preexistente, cargamos los DataSets para sus datos, domicilios, mails y teléfonos.
            'En caso de que se este dando de Alta uno, dejamos el formulario preparado
            If m_frmMeFormFichaDelegacion.IdEntidad <> -1 Then
                'Cargamos el DataSet de la Delegacion
                CargarDataSetDelegacion()
                'Cargamos todos los datos en los controles del formulario
                CargarDataSetDelegacionEnControles()
                '**************************************************************************************
                'Cargamos el DataSet de los Domicilios/Teléfonos-Faxes/Mails del Organismo
                CargarDataSetDomTelMails()
                'Cargamos todos los domicilios ,teléfonos y mails del organismo en el control
                CargarDataSetDomTelMailEnControles()

                ' NIF cannot be changed on a stored record. Only LimpiarControles enables it
                ' again, and GuardarCambios never writes it.
                m_frmMeFormFichaDelegacion.WinTextBoxNIF.Enabled = False
                ' Layout is suspended around the display mode switch so the controls are not
                ' laid out once per change.
                m_frmMeFormFichaDelegacion.SuspendLayout()
                m_frmMeFormFichaDelegacion.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaDelegacion.ResumeLayout()
                ' The title reads the name and code text boxes, so this must run after the
                ' controls are filled.
                EstablecerPropiedadesFormulario("existente")
            Else
                'En el caso de que se trate de Nuevo entidad estableceremos el campo el Titulo y el Nombre dependiendo de su formulario.
                EstablecerPropiedadesFormulario("nuevo")
                ' The panel holding the editable fields is enabled so a new record can be
                ' typed in.
                m_frmMeFormFichaDelegacion.WinRoundPanel1.Enabled = True
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally


        End Try
    End Sub


    ''' <summary><para>
    ''' Método llamado desde el Menú contextual.
    ''' Carga de Datos de la delegación en modo edición.</para>
    ''' </summary>  
    ''' <remarks>
    ''' Si la delegación existe con valor en el idEntidad, entonces pasa a modo edición
    ''' </remarks>
    Friend Sub MenuEditarDatosDelegacion()
        Try
            ' Edit mode is allowed only when IdEntidad is not -1.
            If m_frmMeFormFichaDelegacion.IdEntidad <> -1 Then
                m_frmMeFormFichaDelegacion.SuspendLayout()
                m_frmMeFormFichaDelegacion.ChangeDisplayMode(DisplayModes.Edit)
                m_frmMeFormFichaDelegacion.ResumeLayout()
                m_frmMeFormFichaDelegacion.WinRoundPanel1.Enabled = True
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditarDelegacion"))
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally


        End Try
    End Sub


    ''' <summary>
    ''' Carga en modo edición de los domicilios/teléfonos-faxes/mails en que se encuentra la ficha
    ''' </summary>
    ''' <remarks>No permite si el organismo no está creado</remarks>
    Friend Sub MenuEditarDirecciones()
        Try
            ' The address, phone and mail editors are refused when IdEntidad is 0 or -1.
            If m_frmMeFormFichaDelegacion.IdEntidad <> 0 AndAlso m_frmMeFormFichaDelegacion.IdEntidad <> -1 Then
                Dim ConfABMs = New ConfiguracionABMs(m_frmMeFormFichaDelegacion.TablesManager1)
                ' The lists are reloaded only when the dialog returns True. Otherwise the
                ' current lists stay as they are.
                If ConfABMs.ABMDomicilios(m_frmMeFormFichaDelegacion.IdEntidad, AgrupadoresTipos.Colegiado) Then
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                ConfABMs = Nothing
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Carga en modo edición de los teléfonos en que se encuentra la ficha
    ''' </summary>
    ''' <remarks>No permite si la entidad no está creada</remarks>
    Friend Sub MenuEditarTelefonos()
        Try
            If m_frmMeFormFichaDelegacion.IdEntidad <> 0 AndAlso m_frmMeFormFichaDelegacion.IdEntidad <> -1 Then
                Dim ConfABMs = New ConfiguracionABMs(m_frmMeFormFichaDelegacion.TablesManager1)
                If ConfABMs.ABMTelefonos(m_frmMeFormFichaDelegacion.IdEntidad) Then
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                ConfABMs = Nothing
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Carga en modo edición de los emails en que se encuentra la ficha
    ''' </summary>
    ''' <remarks>No permite si la entidad no está creada</remarks>
    Friend Sub MenuEditarMails()
        Try
            If m_frmMeFormFichaDelegacion.IdEntidad <> 0 AndAlso m_frmMeFormFichaDelegacion.IdEntidad <> -1 Then
                Dim ConfABMs = New ConfiguracionABMs(m_frmMeFormFichaDelegacion.TablesManager1)
                If ConfABMs.ABMMails(m_frmMeFormFichaDelegacion.IdEntidad) Then
                    CargarDataSetDomTelMails()
                    CargarDataSetDomTelMailEnControles()
                End If
                ConfABMs = Nothing
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary><para>
    ''' Nuevo: Ponemos el id de la Delegacion a 0, borramos los registros del ListView para domicilios telefonos y faxes. Se pone a en modo Edicion el Formulario y borramos el DS.
    ''' </para></summary>
    ''' <remarks>Se esta dando de Alta</remarks>
    Friend Sub MenuNuevo()
        ' LimpiarControles sets IdEntidad to 0 and switches to edit mode. LimpiarVariables
        ' then drops both datasets, so nothing from the previous record remains.
        Try
            'Se borran los valores del Formulario y las variables.
            LimpiarControles()
            LimpiarVariables()

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


    ''' <summary><para>
    ''' Comprueba los campos obligatorios y: Si se esta dando de Alta: Crea uno nuevo, lo Inserta y lo carga en los controles del Formulario.
    ''' Si la delegacion preexistente tiene Idenidad valido, se Modifica si se ha producido algunos Cambio.
    ''' </para></summary>
    ''' <remarks>Puede ser Alta o Modificacion</remarks>
    Friend Sub WinButtonAceptar_Click()
        Try
            'Si el identificador de la Delegacion es distinto de -1 y de 0, se esta modificando uno preexistente
            If m_frmMeFormFichaDelegacion.IdEntidad <> -1 AndAlso m_frmMeFormFichaDelegacion.IdEntidad <> 0 Then
                'Si el formulario es válido(Comprobación de campos obligatorios) entonces procedemos a Guardar
                If ComprobarCamposObligatorios() Then
                    If GuardarCambios() Then
                        m_frmMeFormFichaDelegacion.SuspendLayout()
                        m_frmMeFormFichaDelegacion.ChangeDisplayMode(DisplayModes.View)
                        m_frmMeFormFichaDelegacion.ResumeLayout()
                        ' After a successful save the fields are locked again.
                        m_frmMeFormFichaDelegacion.WinRoundPanel1.Enabled = False
                    Else
                        ' After a failed update, RejectChanges has restored the row, so
                        ' reloading the controls discards the user's edits.
                        WinMsgForm.ShowError(ResourcesPool.DefaultError)
                        CargarDataSetDelegacionEnControles()
                    End If
                End If
            Else
                If ComprobarCamposObligatorios() Then
                    If GuardarNuevoDelegacion() Then
                        m_frmMeFormFichaDelegacion.SuspendLayout()
                        m_frmMeFormFichaDelegacion.ChangeDisplayMode(DisplayModes.View)
                        m_frmMeFormFichaDelegacion.ResumeLayout()
                        m_frmMeFormFichaDelegacion.WinRoundPanel1.Enabled = False
                    Else
                        ' After a failed insert the typed values stay in the controls, so the
                        ' user can retry.
                        WinMsgForm.ShowError(ResourcesPool.DefaultError)

                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub



    ''' <summary><para>
    ''' Cancela para de Nuevo Delegacion o de Modificacion. En caso de Nueva Delegacion, se cierra el Formulario.
    ''' </para></summary>
    Friend Sub WinButtonCancelar_Click()
        Try
            ' Any IdEntidad other than 0 and -1 reloads the last saved values. Those two
            ' close the form.
            If m_frmMeFormFichaDelegacion.IdEntidad <> 0 AndAlso m_frmMeFormFichaDelegacion.IdEntidad <> -1 Then
                'Se dejan los datos como estaban
                CargarDataSetDelegacionEnControles()

                'Formulario en modo No Editable
                m_frmMeFormFichaDelegacion.SuspendLayout()
                m_frmMeFormFichaDelegacion.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaDelegacion.ResumeLayout()

                m_frmMeFormFichaDelegacion.WinRoundPanel1.Enabled = False
            Else
                'Cerramos el Formulario
                m_frmMeFormFichaDelegacion.Close()
                m_frmMeFormFichaDelegacion.Dispose()
                m_frmMeFormFichaDelegacion = Nothing
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' El Formulario pasa a ser No Editable. Se recargan los datos.
    ''' </summary>
    ''' <remarks>El idioma se ha modificado y los detalles se han actualizado desde el manager.</remarks>
    Friend Sub ChangeLanguage()
        Try
            'Si es un Organismo existente entonces recargamos los datos
            If m_frmMeFormFichaDelegacion.IdEntidad <> -1 AndAlso m_frmMeFormFichaDelegacion.IdEntidad <> 0 Then
                'Cargamos los datos de la Delegacion
                CargarDataSetDelegacionEnControles()
                'Comprobamos si hay algún registro
                If Not m_dSetDomTelMails Is Nothing Then
                    ' The lists are refetched only if one of them shows items. The fetch
                    ' passes the current language, so translated texts come from the server.
                    If m_frmMeFormFichaDelegacion.WinListViewDomicilios.Items.Count > 0 OrElse m_frmMeFormFichaDelegacion.WinListViewTelefonos.Items.Count > 0 OrElse m_frmMeFormFichaDelegacion.WinListViewMails.Items.Count > 0 Then
                        'Recargamos los datos de los domicilios, teléfonos y Mails
                        CargarDataSetDomTelMails()
                        CargarDataSetDomTelMailEnControles()
                    End If
                End If
                ' The title is rebuilt only when a record dataset exists, because it reads the
                ' name and code text boxes.
                If Not m_dSetDelegacion Is Nothing Then
                    EstablecerPropiedadesFormulario("existente")
                End If
            Else
                EstablecerPropiedadesFormulario("nuevo")
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

#Region "Operaciones Privadas"

    ''' <summary>
    ''' Inicializa el DS de la delegacion con todos sus campos
    ''' </summary>
    Private Sub CargarDataSetDelegacion()
        Dim seCODelegacion As Delegacion = Nothing
        Try
            seCODelegacion = New Delegacion
            '**********************************************************
            'Cargamos el DS del Organismo Actual con todos sus datos
            m_dSetDelegacion = New DataSet(TABLA_DELEGACION)
            ' The returned dataset replaces the empty one. It must contain a table named
            ' Delegaciones with at least one row, or row 0 below will fail.
            m_dSetDelegacion = seCODelegacion.GetDelegacion(m_frmMeFormFichaDelegacion.IdEntidad)
            '**********************************************************

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            If Not seCODelegacion Is Nothing Then
                seCODelegacion = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Carga los datos del DS de la delegacion en los controles
    ''' </summary>
    Private Sub CargarDataSetDelegacionEnControles()
        Dim drDatosDelegacion As DataRow
        Try
            ' Row 0 is the only record used. An empty table raises an error here, which is
            ' logged and rethrown as LogSavedException.
            drDatosDelegacion = m_dSetDelegacion.Tables(TABLA_DELEGACION).Rows.Item(0)
            'Se le pasa al TextBox del NIF el valor correspondiente al registro de la tabla
            If Not IsDBNull(drDatosDelegacion.Item(CAMPO_NIF)) Then
                m_frmMeFormFichaDelegacion.WinTextBoxNIF.Text = CType(drDatosDelegacion.Item(CAMPO_NIF), String)
            Else
                m_frmMeFormFichaDelegacion.WinTextBoxNIF.Text = ""
            End If
            'Se le pasa al TextBox de Observaciones el valor correspondiente al registro de la tabla
            If Not IsDBNull(drDatosDelegacion.Item(CAMPO_OBSERVACIONES)) Then
                m_frmMeFormFichaDelegacion.WinTextBoxObservaciones.Text = CType(drDatosDelegacion.Item(CAMPO_OBSERVACIONES), String)
            Else
                m_frmMeFormFichaDelegacion.WinTextBoxObservaciones.Text = ""
            End If
            'Se le pasa al TextBox del Nombre el valor correspondiente al registro de la tabla
            If Not IsDBNull(drDatosDelegacion.Item(CAMPO_NOMBRE)) Then
                m_frmMeFormFichaDelegacion.WinTextBoxNombre.Text = CType(drDatosDelegacion.Item(CAMPO_NOMBRE), String)
            Else
                m_frmMeFormFichaDelegacion.WinTextBoxNombre.Text = ""
            End If
            'Se le pasa al TextBox del Codigo el valor correspondiente al registro de la tabla
            If Not IsDBNull(drDatosDelegacion.Item(CAMPO_CODIGO)) Then
                m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Text = CType(drDatosDelegacion.Item(CAMPO_CODIGO), String)
            Else
                m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Text = ""
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            drDatosDelegacion = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Inicializa el DS de los domicilios/teléfonos por fax,mail del actual Org de cara a su actualización
    ''' </summary>
    Private Sub CargarDataSetDomTelMails()
        Dim seOrganismo As Organismo
        Try
            seOrganismo = New Organismo
            ' The language is sent so the returned descriptions match the current interface
            ' language.
            m_dSetDomTelMails = seOrganismo.GetDomTelMails(m_frmMeFormFichaDelegacion.IdEntidad, ResourcesPool.ActualLanguage)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            seOrganismo = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Actualiza los 3 listview con los domicilios/telefonos/mails de los organismos
    ''' Idem si se produce un cambio de idioma
    ''' </summary>
    Private Sub CargarDataSetDomTelMailEnControles()
        Try
            ' Each list binds to one table by name, so the dataset must contain all three
            ' tables.
            m_frmMeFormFichaDelegacion.WinListViewDomicilios.Bind(m_dSetDomTelMails, "Domicilios")
            m_frmMeFormFichaDelegacion.WinListViewDomicilios.Refresh()
            m_frmMeFormFichaDelegacion.WinListViewTelefonos.Bind(m_dSetDomTelMails, "Telefonos")
            m_frmMeFormFichaDelegacion.WinListViewTelefonos.Refresh()
            m_frmMeFormFichaDelegacion.WinListViewMails.Bind(m_dSetDomTelMails, "Mails")
            m_frmMeFormFichaDelegacion.WinListViewMails.Refresh()

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


    ''' <summary>
    ''' Guarda cambios realizados en la delegacion
    ''' </summary>
    Private Function GuardarCambios() As Boolean
        Dim drDelegacion As DataRow
        Dim delDelegacion As Delegacion
        Dim lHayCambios As Boolean
        Dim lActualizadoCorrecto As Boolean
        Try
            ' The row is read by table index 0, while the load code uses the table name. Both
            ' refer to the one table returned by GetDelegacion.
            drDelegacion = m_dSetDelegacion.Tables(0).Rows.Item(0)
            'Ahora se comprueba si se han producido cambios tanto en los datos de la Entidad como en los campos de la DelegacionProceso.
            If m_frmMeFormFichaDelegacion.WinTextBoxNombre.Text.Trim <> drDelegacion.Item(CAMPO_NOMBRE) Then
                lHayCambios = True
            Else
                If m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Text.Trim <> drDelegacion.Item(CAMPO_CODIGO) Then
                    lHayCambios = True
                Else
                    'Se incluye también para que se sigan manteniendo las observaciones tras agregar/modificar los domicilios/telefonos/mails
                    If IsDBNull(drDelegacion.Item(CAMPO_OBSERVACIONES)) Then
                        If m_frmMeFormFichaDelegacion.WinTextBoxObservaciones.Text.Trim <> "" Then
                            lHayCambios = True
                        End If
                    Else
                        If m_frmMeFormFichaDelegacion.WinTextBoxObservaciones.Text.Trim <> drDelegacion.Item(CAMPO_OBSERVACIONES) Then
                            lHayCambios = True
                        End If
                    End If
                End If
            End If
            'Si ha habido cambios en los datos de la Entidad se modificarán en el DS
            If lHayCambios Then
                ' All three fields are written together, even when only one changed.
                drDelegacion.Item(CAMPO_NOMBRE) = m_frmMeFormFichaDelegacion.WinTextBoxNombre.Text.Trim
                drDelegacion.Item(CAMPO_OBSERVACIONES) = m_frmMeFormFichaDelegacion.WinTextBoxObservaciones.Text.Trim
                drDelegacion.Item(CAMPO_CODIGO) = m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Text.Trim
                ' Every update also sets the organism type to DelegacionColegial.
                drDelegacion.Item(CAMPO_TIPO_ORGANISMO) = ComponentesDeServidor.Constantes.TiposOrganismos.DelegacionColegio
                delDelegacion = New ComponentesDeServidor.Entidades.Delegacion
                lActualizadoCorrecto = delDelegacion.UpdateDelegacion(m_frmMeFormFichaDelegacion.IdEntidad, m_frmMeFormFichaDelegacion.IdColegio, m_dSetDelegacion, EstadoDeUsuario.UsuarioConectado)
                If lActualizadoCorrecto Then
                    ' Accepting here makes the saved values the new baseline for the next
                    ' comparison and for RejectChanges.
                    m_dSetDelegacion.AcceptChanges()
                    Return True
                Else
                    ' This restores the row to its last accepted values. The function then
                    ' returns False, and the caller reloads the controls from the restored
                    ' row.
                    m_dSetDelegacion.RejectChanges()
                End If
            Else
                ' With no changes there is no server call, and the save counts as successful.
                Return True
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            drDelegacion = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Guarda los datos de una nueva delegacion en la base de datos y en el DS de trabajo
    ''' </summary>
    Private Function GuardarNuevoDelegacion() As Boolean
        Dim dtTablaDelegacion As DataTable
        Dim llTotalFilas As Integer
        Dim delDelegacion As Delegacion
        'Columnas que tendrá el DataTable CODelegacions
        Dim fila(5) As Object

        Try
            dtTablaDelegacion = New DataTable(TABLA_DELEGACION)
            dtTablaDelegacion.Columns.Add(CAMPO_ID_ENTIDAD, Type.GetType("System.Int64"))
            ' Placeholder id. It is replaced by the id the server returns after the insert.
            fila(0) = 0
            dtTablaDelegacion.Columns.Add(CAMPO_NIF, Type.GetType("System.String"))
            fila(1) = m_frmMeFormFichaDelegacion.WinTextBoxNIF.Text.Trim
            dtTablaDelegacion.Columns.Add(CAMPO_OBSERVACIONES, Type.GetType("System.String"))
            fila(2) = m_frmMeFormFichaDelegacion.WinTextBoxObservaciones.Text.Trim
            dtTablaDelegacion.Columns.Add(CAMPO_NOMBRE, Type.GetType("System.String"))
            fila(3) = m_frmMeFormFichaDelegacion.WinTextBoxNombre.Text.Trim
            dtTablaDelegacion.Columns.Add(CAMPO_TIPO_ORGANISMO, Type.GetType("System.Int64"))
            fila(4) = CInt("7")
            dtTablaDelegacion.Columns.Add(CAMPO_CODIGO, Type.GetType("System.String"))
            fila(5) = m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Text.Trim
            'Se añade la fila al DataTable
            dtTablaDelegacion.Rows.Add(fila)
            m_dSetDelegacion = New DataSet(TABLA_DELEGACION)
            'Se añade la tabla creada al DataSet
            m_dSetDelegacion.Tables.Add(dtTablaDelegacion)
            delDelegacion = New ComponentesDeServidor.Entidades.Delegacion
            'Se almacenan los datos en la BD.
            llTotalFilas = delDelegacion.InsertDelegacion(m_dSetDelegacion, EstadoDeUsuario.UsuarioConectado, m_frmMeFormFichaDelegacion.IdColegio)
            If llTotalFilas <> -1 Then
                ' Se asigna el identificador de la delegacion.
                m_dSetDelegacion.Tables(0).Rows(0).Item(CAMPO_ID_ENTIDAD) = llTotalFilas
                m_dSetDelegacion.AcceptChanges()
                ' IdEntidad must be set before EstablecerPropiedadesFormulario, which builds
                ' FormId from it.
                m_frmMeFormFichaDelegacion.IdEntidad = llTotalFilas
                ' NIF cannot be changed on a stored record, as after loading one.
                m_frmMeFormFichaDelegacion.WinTextBoxNIF.Enabled = False
                EstablecerPropiedadesFormulario("existente")
                Return True
            Else
                ' On failure the dataset is discarded and IdEntidad goes back to 0, as after
                ' MenuNuevo.
                m_dSetDelegacion.RejectChanges()
                m_dSetDelegacion.Dispose()
                m_dSetDelegacion = Nothing
                m_frmMeFormFichaDelegacion.IdEntidad = 0
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Function

    ''' <summary>
    ''' Inicializa los valores de los controles del Formulario para crear una nueva delegacion.
    ''' </summary>
    Private Sub LimpiarControles()
        Try
            'Ponemos el Código del Organismo a 0
            m_frmMeFormFichaDelegacion.IdEntidad = 0

            'Se Borran/inicializan los controles necesarios para realizar una nueva Delegacion
            m_frmMeFormFichaDelegacion.WinTextBoxNIF.Text = ""
            ' NIF is editable only while a new record is entered.
            m_frmMeFormFichaDelegacion.WinTextBoxNIF.Enabled = True
            m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Text = ""
            m_frmMeFormFichaDelegacion.WinTextBoxNombre.Text = ""
            m_frmMeFormFichaDelegacion.WinTextBoxObservaciones.Text = ""
            m_frmMeFormFichaDelegacion.WinListViewDomicilios.Items.Clear()
            m_frmMeFormFichaDelegacion.WinListViewTelefonos.Items.Clear()
            m_frmMeFormFichaDelegacion.WinListViewMails.Items.Clear()

            'Ponemos el Formulario en modo Editable
            m_frmMeFormFichaDelegacion.SuspendLayout()
            ' The edit mode switch is wrapped in Suspend/ResumeLayout, as in the other mode
            ' changes.
            m_frmMeFormFichaDelegacion.ChangeDisplayMode(DisplayModes.Edit)
            m_frmMeFormFichaDelegacion.ResumeLayout()

            'Se habilita el RoundPanel
            m_frmMeFormFichaDelegacion.WinRoundPanel1.Enabled = True

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Establece las variables de la clase a Nothing
    ''' </summary>
    Private Sub LimpiarVariables()
        Try
            m_dSetDelegacion = Nothing
            m_dSetDomTelMails = Nothing

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Sub


    ''' <summary>
    ''' Comprueba la existencia de los campos obligatorios NIF,Nombre y Código en la Delegacion
    ''' </summary>
    ''' <returns>True si los campos obligatorios están correctamente introducidos</returns>
    Private Function ComprobarCamposObligatorios() As Boolean
        Try
            'Si el Código del NIF del Organismo está vacío, entonces mostramos el Error de NIF obligatorio
            If m_frmMeFormFichaDelegacion.WinTextBoxNIF.Text.Trim <> "" Then
                'Si el campo Nombre está vacío, entonces mostramos el Error de Nombre obligatorio
                If m_frmMeFormFichaDelegacion.WinTextBoxNombre.Text.Trim <> "" Then
                    'Si el campo Codigo del Organismo está vacío, entonces mostramos el Error de Código obligatorio
                    If m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Text.Trim <> "" Then
                        Return True
                    Else
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextCodigoObligatorio"))
                        m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Focus()
                    End If
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirNombre"))
                    m_frmMeFormFichaDelegacion.WinTextBoxNombre.Focus()
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirNif"))
                m_frmMeFormFichaDelegacion.WinTextBoxNIF.Focus()
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Function

    ''' <summary>
    ''' Establece el título de la ficha en el homónimo de la entidad y modifica el nombre de la presentación
    ''' </summary>
    ''' <param name="sTipo">"nuevo" o "existente"</param>
    Private Sub EstablecerPropiedadesFormulario(ByVal sTipo As String)
        Try
            ' Only the exact strings "nuevo" and "existente" are handled. Any other value
            ' leaves the title and caption unchanged.
            Select Case sTipo
                Case "nuevo"
                    m_frmMeFormFichaDelegacion.EstablecerTitulo(ResourcesPool.GetString("TextNuevaDelegacion"))
                    m_frmMeFormFichaDelegacion.Text = ResourcesPool.GetString("TextNuevaDelegacion")

                Case "existente"
                    ' The title comes from the text boxes, so the controls must hold the
                    ' record's values first.
                    m_frmMeFormFichaDelegacion.EstablecerTitulo(m_frmMeFormFichaDelegacion.WinTextBoxNombre.Text)
                    m_frmMeFormFichaDelegacion.Text = ResourcesPool.GetString("TextDelegacion") + " " + m_frmMeFormFichaDelegacion.WinTextBoxCodigo.Text
                    ' FormId is refreshed here, so a newly inserted record gets an id such as
                    ' "Delegacion42" instead of the one set in the constructor.
                    m_frmMeFormFichaDelegacion.FormId = "Delegacion" & m_frmMeFormFichaDelegacion.IdEntidad
            End Select

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Sub

#End Region

End Class
