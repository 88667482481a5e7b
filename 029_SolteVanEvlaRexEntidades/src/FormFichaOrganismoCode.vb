Imports Generic

''' <summary>
''' Logic behind FormFichaOrganismo. An IdEntidad of -1 on the form marks an organismo not yet
''' saved, and every menu action checks it before working on the record.
''' </summary>
Public Class FormFichaOrganismoCode

#Region "Atributos"
    Private m_frmMeFormFichaOrganismo As FormFichaOrganismo
    ''' <summary>
    ''' Holds the organismo row in Tables(0), plus EntidadesDelegadas and EntidadPadre when loaded
    ''' from the server. For a new organismo it holds only the built row and EntidadPadre.
    ''' </summary>
    Private m_dSetOrganismo As DataSet
    Private m_dSetDomTelMails As DataSet
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Set at the end of a successful Load; until then ChangeLanguage always reloads.
    ''' </summary>
    Private m_bFormload As Boolean
    ''' <summary>
    ''' The language in effect when the controls were last filled; ChangeLanguage compares against
    ''' it.
    ''' </summary>
    Private m_iCurrentLanguage As Integer

#End Region

#Region "Constantes"

    'Constantes del formulario
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const TABLA_TIPO_ORGANISMO As String = "Tipos_Organismos"

    'Definimos los nombres de las columnas
    Enum ColumnasDomicilios
        calle
        cp
        municipio
        tipoDomicilio
        localidad
        id_municipio
        id_domicilio
    End Enum


#End Region

#Region "Constructor"

    Public Sub New(ByRef frmFormFichaOrganismo As FormFichaOrganismo)
        Try
            'Guardamos el formulario desde donde se llama
            m_frmMeFormFichaOrganismo = frmFormFichaOrganismo

            'Guardamos el idioma actual
            m_iCurrentLanguage = Resources.ResourcesPool.ActualLanguage

        Catch exLogSaved As Log.LogSavedException
            ' LogSavedException means the error was already logged, so it is rethrown as is. Any
            ' other error is logged remotely once and replaced by LogSavedException. Every member
            ' follows this pattern.
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

#End Region

#Region "Métodos públicos"

    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' This also serves as the full reload behind Refrescar. It always ends in read-only mode for
    ''' an existing organismo and in edit mode for a new one.
    ''' </summary>
    Friend Sub FormFichaOrganismo_Load()
        Try
            'Cargamos la combo
            Me.CargarComboDeTipos()

            'Distinguimos si es un sujeto nuevo o existente
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then

                'Cargamos los dataSets
                Me.CargarDataSetOrganismo()
                ' Both DataSets must be loaded before the controls, which read Tables(0).Rows(0)
                ' and the EntidadesDelegadas and EntidadPadre tables.
                Me.CargarDataSetDomTelMails()

                'Cargamos los DataSets en los controles
                CargarDataSetOrganismoEnControles()
                CargarDataSetDomTelMailEnControles()

                ' The NIF is changed only through MenuCambioNif, so the box stays disabled for an
                ' existing organismo.
                Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNIF.Enabled = False

                'Suspendemos el layout
                Me.m_frmMeFormFichaOrganismo.SuspendLayout()
                Me.m_frmMeFormFichaOrganismo.ChangeDisplayMode(Gui.DisplayModes.View)

                '2828: Conserje: No visualizar nif delegado en TORTAFEN 
                If ComponentesDeServidor.Constantes.TORNERA Then
                    ' Set after ChangeDisplayMode so these stay hidden whatever the mode switch
                    ' did to them.
                    Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinLabelNifDelegado.Visible = False
                    Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.Visible = False
                End If

                'Activamos el repintado del formulario
                Me.m_frmMeFormFichaOrganismo.ResumeLayout()

                'Cambiamos las propiedades del form
                Me.EstablecerPropiedadesFormulario("existente")

            Else

                'El formulario de direcciones siempre está habilitado..
                Me.m_frmMeFormFichaOrganismo.WinRoundPanel1.Enabled = True

                'Cambiamos las propiedades del form
                Me.EstablecerPropiedadesFormulario("nuevo")

                'Activamos la edición
                Me.MenuEdicion(False)

            End If

            'Indicamos que el formulario se ha cargado
            Me.m_bFormload = True

            '2828: Conserje: No visualizar nif delegado en TORTAFEN 
            If ComponentesDeServidor.Constantes.TORNERA Then
                ' Repeated after both branches so the parent-NIF controls are hidden for new
                ' organismos too.
                Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinLabelNifDelegado.Visible = False
                Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.Visible = False
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuEditarDatosPersonales()
        Dim oEncargante As New ComponentesDeServidor.Entidades.Encargante
        Try
            'Comprobamos si tenemos cargado un organismo existente
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then
                Dim bContinuar As Boolean = True
                Dim bEditable As Boolean
                ' An entity that is encargante of visado documents may still be edited, but only
                ' after the user answers Yes; any other answer leaves the record untouched. The
                ' same check guards addresses and the NIF change, but not phones or mails.
                bEditable = oEncargante.ExisteEntidadComoEncarganteDeDocsVisados(Me.m_frmMeFormFichaOrganismo.IdEntidad)
                If bEditable = True Then
                    If Gui.Forms.WinMsgForm.ShowQuestion(Resources.ResourcesPool.GetString("TextMessageEncarganteExisteOrganismoEnDocumentosVisados"), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bContinuar = False
                    End If
                End If

                If bContinuar = True Then

                    'Suspendemos el layout
                    Me.m_frmMeFormFichaOrganismo.SuspendLayout()

                    'Pasamos el formulario a modo edicion
                    Me.m_frmMeFormFichaOrganismo.ChangeDisplayMode(Gui.DisplayModes.Edit)

                    '2828: Conserje: No visualizar nif delegado en TORTAFEN 
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinLabelNifDelegado.Visible = False
                        Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.Visible = False
                    Else
                        ' The parent combo becomes editable only when a parent is already
                        ' selected.
                        If (Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue Is Nothing) = False Then
                            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.NotMandatory
                        End If
                    End If
                    'Activamos el repintado del formulario
                    Me.m_frmMeFormFichaOrganismo.ResumeLayout()

                    'El formulario de direcciones siempre está habilitado..
                    Me.m_frmMeFormFichaOrganismo.WinRoundPanel1.Enabled = True

                    'Cambiamos el menu
                    Me.MenuEdicion(False)
                End If
            Else

                'Informamos al usuario que primero debe guardar el sujeto
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextCondicionEditarOrganismo"))

            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuEditarDirecciones()
        Dim frmDirecciones As FormDirecciones
        Dim oEncargante As New ComponentesDeServidor.Entidades.Encargante
        Try
            'Comprobamos si tenemos cargado un Organismo existente
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then
                Dim bContinuar As Boolean = True
                Dim bEditable As Boolean
                bEditable = oEncargante.ExisteEntidadComoEncarganteDeDocsVisados(Me.m_frmMeFormFichaOrganismo.IdEntidad)
                If bEditable = True Then
                    If Gui.Forms.WinMsgForm.ShowQuestion(Resources.ResourcesPool.GetString("TextMessageEncarganteExisteOrganismoEnDocumentosVisados"), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bContinuar = False
                    End If
                End If

                If bContinuar = True Then

                    'Instanciamos el formulario de direcciones
                    frmDirecciones = New FormDirecciones(Me.m_frmMeFormFichaOrganismo.IdEntidad, ComponentesDeServidor.Constantes.AgrupadoresTipos.Organismo, False)

                    'Cambiamos las propiedades de los controles
                    frmDirecciones.ChangeLanguage(Resources.ResourcesPool.Manager)
                    ' The addresses are re-read after the dialog closes, however it was closed.
                    frmDirecciones.ChangeColor()

                    'Pintamos el formulario
                    frmDirecciones.ShowDialog()

                    'Refrescamos el formulario
                    Me.m_frmMeFormFichaOrganismo.Refresh()

                    'Cargamos los datasets con los datos modificados  
                    Me.CargarDataSetDomTelMails()

                    'Cargamos los datasets en los controles del formulario
                    Me.CargarDataSetDomTelMailEnControles()

                End If

            Else
                'Informamos al usuario que primero debe guardar el sujeto
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextCondicionEditarOrganismo"))
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            'Liberamos objetos
            If frmDirecciones Is Nothing = False Then frmDirecciones.Dispose()
        End Try
    End Sub

    Friend Sub MenuEditarTelefonos()
        Dim frmTelefonos As ConfiguracionABMs
        Try
            'Comprobamos si tenemos cargado un Organismo existente
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then

                'Instanciamos el formulario de telefonos.
                frmTelefonos = New ConfiguracionABMs(m_frmMeFormFichaOrganismo.TablesManager1)

                'Lanzamos el formulario
                If frmTelefonos.ABMTelefonos(CStr(Me.m_frmMeFormFichaOrganismo.IdEntidad)) = True Then
                    'Cargamos los DataSets
                    Me.CargarDataSetDomTelMails()

                    'Cargamos los DataSets en los controles
                    Me.CargarDataSetDomTelMailEnControles()
                End If

                'Liberamos el formulario
                frmTelefonos = Nothing
            Else

                'Informamos al usuario que primero debe guardar el sujeto
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextCondicionEditarOrganismo"))
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuCambioNif()
        Dim oEncargante As New ComponentesDeServidor.Entidades.Encargante
        Dim frmCambioNif As FormCambioNif
        Dim sNifOrigen As String
        Try
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then
                Dim bContinuar As Boolean = True
                Dim bEditable As Boolean
                bEditable = oEncargante.ExisteEntidadComoEncarganteDeDocsVisados(Me.m_frmMeFormFichaOrganismo.IdEntidad)
                If bEditable = True Then
                    If Gui.Forms.WinMsgForm.ShowQuestion(Resources.ResourcesPool.GetString("TextMessageEncarganteExisteOrganismoEnDocumentosVisados"), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bContinuar = False
                    End If
                End If

                If bContinuar = True Then

                    ' The current NIF, trimmed, is handed to the dialog as the origin NIF.
                    sNifOrigen = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNIF.Text.Trim

                    'Abrimos el formulario
                    frmCambioNif = New FormCambioNif(Me.m_frmMeFormFichaOrganismo.IdEntidad, sNifOrigen)
                    frmCambioNif.ChangeLanguage(Resources.ResourcesPool.Manager)
                    frmCambioNif.ChangeColor()
                    ' Refrescar re-runs the whole load, so a changed NIF is shown and the form
                    ' returns to read-only mode.
                    frmCambioNif.ShowDialog()
                    frmCambioNif.Dispose()

                    'Actualizamos el formulario
                    Me.Refrescar()
                End If
            Else
                'Informamos al usuario que primero debe guardar el sujeto
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextCondicionEditarOrganismo"))
            End If
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub Refrescar()
        Try
            ' A full reload: type combo, both DataSets, controls, display mode and title.
            Me.FormFichaOrganismo_Load()
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuEditarMails()
        Try
            'Comprobamos si tenemos cargado un Organismo existente
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then

                'Instanciamos el formulario de e-mails.
                Dim frmMails As New ConfiguracionABMs(m_frmMeFormFichaOrganismo.TablesManager1)

                'Lanzamos el formulario
                If frmMails.ABMMails(CStr(Me.m_frmMeFormFichaOrganismo.IdEntidad)) = True Then

                    'Cargamos los DataSets
                    Me.CargarDataSetDomTelMails()

                    'Cargamos los DataSets en los controles
                    Me.CargarDataSetDomTelMailEnControles()
                End If
                'Liberamos el formulario
                frmMails = Nothing
            Else
                'Informamos al usuario que primero debe guardar el sujeto
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextCondicionEditarOrganismo"))
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub MenuImprimirSobres()
        Try
            'Creamos el contenido imprimible que sera un sobre
            Dim oSobre As New SolteVan.EvlaRex.InformesEImpresion.ContenidoImprimible
            Dim utilidadesImpresion As New SolteVan.EvlaRex.InformesEImpresion.UtilidadesImpresion
            ' The envelope content is read for the principal address of this entity.
            oSobre = utilidadesImpresion.LeerContenidoImprimibleSobre(Nothing, oSobre, Me.m_frmMeFormFichaOrganismo.IdEntidad, ComponentesDeServidor.Constantes.TiposDomicilios.Social)

            'Creamos el formulario de configuración de impresión
            Dim frmConfig As SolteVan.EvlaRex.InformesEImpresion.FormConfiguracionImpresion = New SolteVan.EvlaRex.InformesEImpresion.FormConfiguracionImpresion(3, Me.m_frmMeFormFichaOrganismo.PrintPreviewDialogOrganismo.Document, oSobre, EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.CodigoDelegacion)

            'Lo pintamos
            Me.m_frmMeFormFichaOrganismo.OnFormShow(frmConfig, True)

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub WinButtonAceptar_Click()
        Dim oEntidad As ComponentesDeServidor.Entidad
        Dim bExisteNif As Boolean
        Dim ds As DataSet
        Try
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then
                ' Validation shows its own messages, so a False result just stops here.
                If Me.ComprobarCamposObligatorios = True Then
                    'Guardamos los valores en el DataSet y en la BdD
                    Me.GuardarCambios()

                    'Refrescamos el formulario de resultados 
                    Me.Refrescar()

                    'Mostramos las diferentes ventanas del menú
                    Me.MenuEdicion(True)
                End If
            Else
                'Comprobamos si el formulario esta listo para introducirlo en BD
                If Me.ComprobarCamposObligatorios = True Then

                    'Comprobamos si hay que buscar entidad Padre
                    If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.None Then
                        'Buscamos el NIF en la base de datos
                        oEntidad = New ComponentesDeServidor.Entidad
                        ds = New DataSet
                        ds = oEntidad.CompruebaExisteNIFDevuelveEntidadesDelegadas(Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNIF.Text.Trim)

                        'Miramos si existe el Nif es bd, el resultado lo devuelve en formato Boolean
                        If ds.Tables.Item("ExisteNif").Rows(0).Item("ExisteNif") = True Then
                            bExisteNif = False
                        Else
                            bExisteNif = True
                        End If
                    Else
                        bExisteNif = True
                    End If


                    If bExisteNif = True Then
                        If Me.GuardarNuevoOrganismo() = True Then
                            'Refrescamos el formulario de resultados 
                            Me.Refrescar()

                            'Mostramos los diferentes menús
                            Me.MenuEdicion(True)
                        Else
                            'No se deja registro porque el propio método ya lo ha realizado
                            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextFalloAltaOrganismo"))
                        End If
                    Else
                        Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNIF.Focus()
                        '2828: Conserje: No visualizar nif delegado en TORTAFEN 
                        If ComponentesDeServidor.Constantes.TORNERA = False AndAlso IsNothing(ds.Tables("EntidadesDelegadas")) = False Then
                            Me.CargaComboEntidadesDelegadas(ds.Tables("EntidadesDelegadas"))
                            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.NotMandatory
                            Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageIndicarEntidadPadre"))
                            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.Focus()
                        Else
                            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextExisteNif"))
                        End If

                    End If
                End If
            End If
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub WinButtonCancelar_Click()
        Try
            ' For an existing organismo, edits are discarded by copying the last loaded
            ' m_dSetOrganismo back into the controls; nothing is re-read from the server. A new
            ' organismo has nothing to return to, so its form is closed.
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then
                'Cargamos los DataSets en controles
                CargarDataSetOrganismoEnControles()

                'Suspendemos el layout
                Me.m_frmMeFormFichaOrganismo.SuspendLayout()
                Me.m_frmMeFormFichaOrganismo.ChangeDisplayMode(Gui.DisplayModes.View)

                '2828: Conserje: No visualizar nif delegado en TORTAFEN 
                If ComponentesDeServidor.Constantes.TORNERA = True Then
                    Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinLabelNifDelegado.Visible = False
                    Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.Visible = False
                End If

                'Activamos el repintado del formulario
                Me.m_frmMeFormFichaOrganismo.ResumeLayout()
                ' The address panel is enabled only while editing or creating.
                Me.m_frmMeFormFichaOrganismo.WinRoundPanel1.Enabled = False

                'Mostramos los diferentes menús
                Me.MenuEdicion(True)
            Else
                'Cerramos el formulario
                Me.m_frmMeFormFichaOrganismo.Close()
                Me.m_frmMeFormFichaOrganismo.Dispose()
                ' After this the class holds no form, so no other member may be called on this
                ' instance.
                Me.m_frmMeFormFichaOrganismo = Nothing
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub ChangeLanguage()
        Try
            'Comprobamos si el formulario esta cargado y si ha cambiado el idioma
            If Me.m_iCurrentLanguage <> Resources.ResourcesPool.ActualLanguage OrElse Me.m_bFormload = False Then

                'Cargamos la combo 
                Me.CargarComboDeTipos()

                'Distinguimos si es un sujeto nuevo o existente
                If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then

                    'Cargamos los DataSets en los controles
                    If Not Me.m_dSetOrganismo Is Nothing Then Me.CargarDataSetOrganismoEnControles()

                    'Cargamos los DataSets en los controles
                    If Not Me.m_dSetDomTelMails Is Nothing Then
                        'Comprobamos si la lista activa es la de domicilios
                        If Me.m_frmMeFormFichaOrganismo.WinListViewDomicilios.Items.Count > 0 OrElse Me.m_frmMeFormFichaOrganismo.WinListViewTelefonos.Items.Count > 0 OrElse Me.m_frmMeFormFichaOrganismo.WinListViewMails.Items.Count > 0 Then

                            'Cargamos los DataSets
                            Me.CargarDataSetDomTelMails()

                            'Cargamos los DataSets en los controles
                            Me.CargarDataSetDomTelMailEnControles()
                        End If
                    End If

                End If

                'Guardamos el idioma actual
                Me.m_iCurrentLanguage = Resources.ResourcesPool.ActualLanguage
            End If

            'Distinguimos si es un sujeto nuevo o existente
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then
                ' Until the organismo DataSet is loaded, the name box used for the title is still
                ' empty, so the title is left alone.
                If Not Me.m_dSetOrganismo Is Nothing Then
                    'Conjunto de propiedades del formulario
                    Me.EstablecerPropiedadesFormulario("existente")
                End If
            Else
                'Conjunto de propiedades del formulario
                Me.EstablecerPropiedadesFormulario("nuevo")
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub Eliminar()
        Dim iRetorno As Integer
        Dim oEntidad As ComponentesDeServidor.Entidades.Organismo
        Try
            If Me.m_frmMeFormFichaOrganismo.IdEntidad <> -1 Then
                'Instanciamos la clase
                oEntidad = New ComponentesDeServidor.Entidades.Organismo

                'Ejecutamos la función
                iRetorno = oEntidad.BorrarOrganismo(Me.m_frmMeFormFichaOrganismo.IdEntidad)

                ' -2, -3 and -1 show TextEntidadEsEncargante, TextEntidadEsRepresentante and
                ' TextEntidadEsArquitecto. Any other result shows nothing here, and the form stays
                ' open.
                If iRetorno = -2 Then
                    Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextEntidadEsEncargante"))
                Else
                    If iRetorno = -3 Then
                        Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextEntidadEsRepresentante"))
                    Else
                        If iRetorno = -1 Then
                            Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextEntidadEsArquitecto"))
                        End If
                    End If
                End If
            End If
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            'Liberamos objetos
            oEntidad = Nothing
        End Try

    End Sub

    Friend Sub MenuVerDocumentos(ByVal iIdDelegacion As Integer)
        Dim dTable As DataTable
        Dim oFrmResultados As FormResultados
        Dim iOrderingColumn As Integer = -1
        Dim iCount As Int32
        Dim oOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering
        Dim alRows As ArrayList
        Dim oFiltroPredefinido As ComponentesDeServidor.FiltrosPredefinidosServidor
        Dim sFiltroConsulta As String
        Try

            oFiltroPredefinido = New ComponentesDeServidor.FiltrosPredefinidosServidor

            'instanciamos la clase que se utiliza para realizar las busquedas predefinidas               
            sFiltroConsulta = Me.DameFiltroConsulta()

            'Realizamos la consulta
            dTable = oFiltroPredefinido.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iCount, ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Documentos, sFiltroConsulta, 25, 1, Resources.ResourcesPool.ActualLanguage, iOrderingColumn, oOrderingDirection, iIdDelegacion, True, True)


            'Si hay solo un resultado, pasamos los datos a la ficha
            If iCount > 0 Then
                ' The query asks for page 1 with 25 rows. It returns the full match count in
                ' iCount, plus the ordering column and direction later copied into the grid. A
                ' single match is opened straight away through the same handler the list uses; two
                ' or more open a list.
                If iCount = 1 Then
                    alRows = New ArrayList(1)
                    alRows.Add(dTable.Rows(0))
                    'lanzamos el evento de seleccion
                    Me.m_frmMeFormFichaOrganismo.LevantarElementosSeleccionados(ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Documentos, alRows)
                Else
                    'Instanciamos el formulario que queremos pintar
                    oFrmResultados = New FormResultados
                    oFrmResultados.oWinPaginationDataGrid.OrderingColumn = iOrderingColumn
                    oFrmResultados.oWinPaginationDataGrid.OrderingDirection = oOrderingDirection

                    'Provocamos una busqueda que mostrara el titulo
                    oFrmResultados.Consulta = sFiltroConsulta
                    ' The list is for browsing only: it has no select button and no new search.
                    oFrmResultados.buttonSelect.Visible = False
                    oFrmResultados.buttonSearch.Visible = False

                    'indicamos el tipo de entidad que vamos a buscar para que pinte unas columnas predeterminadas
                    oFrmResultados.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Documentos
                    oFrmResultados.TabbedForm = True

                    'Establecemos el comportamiento del DataGrid
                    oFrmResultados.MultipleSelection = False

                    ' RegisterCount is the total number of matches, not the page size. For
                    ' example, 60 matches at 25 per page give 3 pages. The 25 must agree with the
                    ' query and with RowsPerPage set at the end.
                    oFrmResultados.oWinPaginationDataGrid.RegisterCount = iCount

                    'Indicamos las columnas que no se mostraran al cargar el formulario
                    oFrmResultados.BasicColumns = oFrmResultados.DameColumnasBasicas(dTable, ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Documentos)

                    'Manejamos los eventos
                    AddHandler oFrmResultados.DataSelected, AddressOf m_frmMeFormFichaOrganismo.LevantarElementosSeleccionados
                    'Ordenación
                    AddHandler oFrmResultados.PreviousPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    ' Page changes, printing and ordering are served by the shared Utilidades
                    ' handlers.
                    AddHandler oFrmResultados.NextPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler oFrmResultados.BeforePrintPreview, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler oFrmResultados.BeforePrint, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler oFrmResultados.OrderByColumn, AddressOf Utilidades.frmResultados_OrderByColumn

                    'Bindeamos los datos
                    oFrmResultados.Bind(dTable)

                    'ocultamos las columnas Sql, id Delegacion, codigo delegacion
                    CType(oFrmResultados.oWinPaginationDataGrid.Grid, Syncfusion.Windows.Forms.Grid.GridControlBase).SetColHidden(1, 2, True)

                    oFrmResultados.ResourceKeyForText = "TextBusquedaDoc"

                    'Mostramos las columnas básicas
                    oFrmResultados.ShowBasicColumnsOnly()

                    'Pintamos el formulario
                    Me.m_frmMeFormFichaOrganismo.OnFormShow(oFrmResultados, True)

                    'establecemos el numero de registros por pagina
                    oFrmResultados.RowsPerPage = 25

                End If
            Else
                'informamos al usuario que no existen resultados y salimos
                Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextNoExistenDocDeOrganismo"))
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            'Liberamos el objeto
            If oFiltroPredefinido Is Nothing = False Then
                oFiltroPredefinido = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as MenuVerDocumentos, for case files, with its own resource keys.
    ''' </summary>
    Friend Sub MenuVerExpedientes(ByVal iIdDelegacion As Integer)
        Dim dTable As DataTable
        Dim oFrmResultados As FormResultados
        Dim iOrderingColumn As Integer = -1
        Dim iCount As Int32
        Dim oOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering
        Dim alRows As ArrayList
        Dim oFiltroPredefinido As ComponentesDeServidor.FiltrosPredefinidosServidor
        Dim sFiltroConsulta As String
        Try

            oFiltroPredefinido = New ComponentesDeServidor.FiltrosPredefinidosServidor

            'instanciamos la clase que se utiliza para realizar las busquedas predefinidas               
            sFiltroConsulta = Me.DameFiltroConsulta()

            'Realizamos la consulta

            dTable = oFiltroPredefinido.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iCount, ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes, sFiltroConsulta, 25, 1, Resources.ResourcesPool.ActualLanguage, iOrderingColumn, oOrderingDirection, iIdDelegacion, True, True)

            'Si hay solo un resultado, pasamos los datos a la ficha
            If iCount > 0 Then
                If iCount = 1 Then
                    alRows = New ArrayList(1)
                    alRows.Add(dTable.Rows(0))
                    'lanzamos el evento de seleccion
                    Me.m_frmMeFormFichaOrganismo.LevantarElementosSeleccionados(ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes, alRows)
                Else
                    'Instanciamos el formulario que queremos pintar
                    oFrmResultados = New FormResultados
                    oFrmResultados.oWinPaginationDataGrid.OrderingColumn = iOrderingColumn
                    oFrmResultados.oWinPaginationDataGrid.OrderingDirection = oOrderingDirection

                    'Provocamos una busqueda que mostrara el titulo
                    oFrmResultados.Consulta = sFiltroConsulta
                    oFrmResultados.buttonSelect.Visible = False
                    oFrmResultados.buttonSearch.Visible = False

                    'indicamos el tipo de entidad que vamos a buscar para que pinte unas columnas predeterminadas
                    oFrmResultados.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes
                    oFrmResultados.TabbedForm = True

                    'Establecemos el comportamiento del DataGrid
                    oFrmResultados.MultipleSelection = False

                    oFrmResultados.oWinPaginationDataGrid.RegisterCount = iCount

                    'Indicamos las columnas que no se mostraran al cargar el formulario
                    oFrmResultados.BasicColumns = oFrmResultados.DameColumnasBasicas(dTable, ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes)

                    'Manejamos los eventos
                    AddHandler oFrmResultados.DataSelected, AddressOf m_frmMeFormFichaOrganismo.LevantarElementosSeleccionados
                    'Ordenación
                    AddHandler oFrmResultados.PreviousPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler oFrmResultados.NextPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler oFrmResultados.BeforePrintPreview, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler oFrmResultados.BeforePrint, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler oFrmResultados.OrderByColumn, AddressOf Utilidades.frmResultados_OrderByColumn

                    'Bindeamos los datos
                    oFrmResultados.Bind(dTable)

                    'ocultamos las columnas Sql, id Delegacion, codigo delegacion
                    CType(oFrmResultados.oWinPaginationDataGrid.Grid, Syncfusion.Windows.Forms.Grid.GridControlBase).SetColHidden(1, 2, True)

                    oFrmResultados.ResourceKeyForText = "TextBusquedaExp"

                    'Mostramos las columnas básicas
                    oFrmResultados.ShowBasicColumnsOnly()

                    'Pintamos el formulario
                    Me.m_frmMeFormFichaOrganismo.OnFormShow(oFrmResultados, True)

                    'establecemos el numero de registros por pagina
                    oFrmResultados.RowsPerPage = 25

                End If
            Else
                'informamos al usuario que no existen resultados y salimos
                Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextNoExistenExpDeOrganismo"))
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            'Liberamos el objeto
            If oFiltroPredefinido Is Nothing = False Then
                oFiltroPredefinido = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "Métodos privados"

    Private Sub CargarComboDeTipos()
        Try
            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.CargarComboTipos()

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Sub

    Private Sub CargarDataSetOrganismo()
        Dim oOrganismo As ComponentesDeServidor.Entidades.Organismo
        Try

            'Instanciamos la clase Organismo
            oOrganismo = New ComponentesDeServidor.Entidades.Organismo

            'Buscamos los datos del organismo
            Me.m_dSetOrganismo = oOrganismo.GetOrganismo(Me.m_frmMeFormFichaOrganismo.IdEntidad)

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oOrganismo = Nothing
        End Try
    End Sub

    Private Sub CargarDataSetOrganismoEnControles()
        Dim drOrganismo As DataRow

        Try
            'Obtenemos la primera fila del dataSet para tenerlas recogidas
            drOrganismo = Me.m_dSetOrganismo.Tables(0).Rows(0)

            'NIF
            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNIF.Text = CStr(drOrganismo.Item(CAMPO_NIF))

            'Observaciones
            If Not IsDBNull(drOrganismo.Item(CAMPO_OBSERVACIONES)) Then
                Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxObservaciones.Text = CStr(drOrganismo.Item(CAMPO_OBSERVACIONES))
            Else
                Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxObservaciones.Text = ""
            End If

            'Nombre
            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNombre.Text = CStr(drOrganismo.Item(CAMPO_NOMBRE))

            'Tipo
            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinComboBoxTipos.SelectedValue = drOrganismo.Item(CAMPO_TIPO_ORGANISMO)

            'Entidad padre

            Me.CargaEntidadesDelegadasEnControles()
            ' View mode keeps the parent combo read-only until an edit opens it.
            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.None

            ' Organismos of type TORTAFEN get the data, address, phone, mail and NIF-change menus
            ' disabled on every load. MenuEdicion(True), called after saving or cancelling,
            ' re-enables all of these except WinMenuEditarDatos.
            If drOrganismo.Item(CAMPO_TIPO_ORGANISMO) = ComponentesDeServidor.Constantes.TiposOrganismos.TORTAFEN Then
                Me.m_frmMeFormFichaOrganismo.WinMenuEditarDatos.Enabled = False
                Me.m_frmMeFormFichaOrganismo.WinMenuEditarDirecciones.Enabled = False
                Me.m_frmMeFormFichaOrganismo.WinMenuEditarTelefonos.Enabled = False
                Me.m_frmMeFormFichaOrganismo.WinMenuEditarMails.Enabled = False
                Me.m_frmMeFormFichaOrganismo.WinMenuCambioNif.Enabled = False
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            drOrganismo = Nothing
        End Try
    End Sub

    Private Sub CargarDataSetDomTelMails()
        Dim oOrganismo As ComponentesDeServidor.Entidades.Organismo
        Try

            'Instanciamos la clase Entidad
            oOrganismo = New ComponentesDeServidor.Entidades.Organismo

            'Buscamos los datos del sujeto
            Me.m_dSetDomTelMails = oOrganismo.GetDomTelMails(Me.m_frmMeFormFichaOrganismo.IdEntidad, Resources.ResourcesPool.ActualLanguage)

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oOrganismo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Needs EntidadesDelegadas and EntidadPadre tables in the GetOrganismo result; a missing table
    ''' ends in the logged exception. The combo is filled only when there are delegated entities,
    ''' and a parent is selected only when the stored Id_Entidad_Padre is not null.
    ''' </summary>
    Private Sub CargaEntidadesDelegadasEnControles()
        Dim blnRetorno As Boolean
        Dim drEntidad As DataRow
        Try
            'Las obtenemos si tiene 
            If m_dSetOrganismo.Tables("EntidadesDelegadas").Rows.Count > 0 Then blnRetorno = True Else blnRetorno = False
            If blnRetorno = True Then
                'Enviamos el dataset con las entidades y sus nifs
                Me.CargaComboEntidadesDelegadas(m_dSetOrganismo.Tables("EntidadesDelegadas"))
            End If

            '*************************************************************************************
            'Obtenemos los datos de la entidad padre
            If m_dSetOrganismo.Tables("EntidadPadre").Rows.Count > 0 Then
                drEntidad = m_dSetOrganismo.Tables("EntidadPadre").Rows(0)
                blnRetorno = True
            Else
                blnRetorno = False
            End If
            If blnRetorno = True Then
                ' SelectedValue matches against Id_Entidad in the combo's source, so the parent
                ' shows only if it is among the EntidadesDelegadas rows.
                If drEntidad.Item("Id_Entidad_Padre") Is DBNull.Value = False _
                Then Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue = drEntidad.Item("Id_Entidad_Padre")
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Private Sub CargarDataSetDomTelMailEnControles()
        Try
            'Domicilios
            Me.m_frmMeFormFichaOrganismo.WinListViewDomicilios.Bind(Me.m_dSetDomTelMails, "Domicilios")
            '------------------------------------------------
            Try
                ' Columns are addressed by the position of each ColumnasDomicilios member, so the
                ' enum order has to match the column order of the Domicilios table. For example,
                ' calle is column 0 and id_domicilio is column 6. Width 0 hides localidad,
                ' id_municipio and id_domicilio while keeping them bound. Any failure while sizing
                ' is swallowed, so the phone and mail lists below are still bound.
                CType(m_frmMeFormFichaOrganismo.WinListViewDomicilios, ListView).Columns(ColumnasDomicilios.tipoDomicilio).Width = 90
                CType(m_frmMeFormFichaOrganismo.WinListViewDomicilios, ListView).Columns(ColumnasDomicilios.calle).Width = 270
                CType(m_frmMeFormFichaOrganismo.WinListViewDomicilios, ListView).Columns(ColumnasDomicilios.municipio).Width = 170
                CType(m_frmMeFormFichaOrganismo.WinListViewDomicilios, ListView).Columns(ColumnasDomicilios.localidad).Width = 0
                CType(m_frmMeFormFichaOrganismo.WinListViewDomicilios, ListView).Columns(ColumnasDomicilios.cp).Width = 75
                CType(m_frmMeFormFichaOrganismo.WinListViewDomicilios, ListView).Columns(ColumnasDomicilios.id_municipio).Width = 0
                CType(m_frmMeFormFichaOrganismo.WinListViewDomicilios, ListView).Columns(ColumnasDomicilios.id_domicilio).Width = 0
            Catch ex As Exception
            End Try
            '------------------------------------------------
            Me.m_frmMeFormFichaOrganismo.WinListViewDomicilios.Refresh()

            'Teléfonos
            Me.m_frmMeFormFichaOrganismo.WinListViewTelefonos.Bind(Me.m_dSetDomTelMails, "Telefonos")
            Me.m_frmMeFormFichaOrganismo.WinListViewTelefonos.Refresh()

            'Mails
            Me.m_frmMeFormFichaOrganismo.WinListViewMails.Bind(Me.m_dSetDomTelMails, "Mails")
            Me.m_frmMeFormFichaOrganismo.WinListViewMails.Refresh()

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Private Sub GuardarCambios()
        Dim drOrganismo As DataRow
        Dim blnCambios As Boolean
        Dim oOrganismo As ComponentesDeServidor.Entidades.Organismo

        Try

            'Obtenemos la primera fila del dataSet para tenerlas recogidas
            drOrganismo = Me.m_dSetOrganismo.Tables(0).Rows(0)

            'Controlamos si se han realizado cambios
            'Nombre
            If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNombre.Text.Trim <> drOrganismo.Item(CAMPO_NOMBRE) OrElse _
               Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinComboBoxTipos.SelectedValue <> drOrganismo.Item(CAMPO_TIPO_ORGANISMO) Then
                'Si se ha realizado un cambio en el nombre
                blnCambios = True
            ElseIf IsDBNull(drOrganismo.Item(CAMPO_OBSERVACIONES)) = True Then
                ' A null Observaciones and a blank box count as equal, so accepting without typing
                ' anything writes nothing.
                If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxObservaciones.Text.Trim <> "" Then
                    'Si se han realizado cambios en las observaciones
                    blnCambios = True
                End If
            ElseIf Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxObservaciones.Text.Trim <> drOrganismo.Item(CAMPO_OBSERVACIONES) Then
                'Si se han realizado cambios en las observaciones
                blnCambios = True
            End If

            'Entidad padre
            If Me.m_dSetOrganismo.Tables("EntidadPadre").Rows.Count > 0 AndAlso Me.m_dSetOrganismo.Tables("EntidadPadre").Rows(0).Item("Id_Entidad_Padre") Is DBNull.Value = False Then
                ' This runs only when a parent is stored. When none is stored, the else branch
                ' treats any selection in the combo as a change.
                If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue <> Me.m_dSetOrganismo.Tables("EntidadPadre").Rows(0).Item("Id_Entidad_Padre") Then
                    ' Si se ha cambiado
                    blnCambios = True
                End If
            Else
                'Si se ha indicado una entidad en la comboNifDelegado, se marca como modificado el campo
                If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue Is Nothing = False Then
                    blnCambios = True

                End If
            End If

            'Si se ha realizado algun cambio procedemos a actualizar los datos
            If blnCambios = True Then
                ' Once anything differs, all three fields are written back from the controls. A
                ' null Observaciones is therefore stored as "" whenever another field changed.
                drOrganismo.Item(CAMPO_NOMBRE) = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNombre.Text.Trim
                drOrganismo.Item(CAMPO_OBSERVACIONES) = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxObservaciones.Text.Trim
                drOrganismo.Item(CAMPO_TIPO_ORGANISMO) = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinComboBoxTipos.SelectedValue

                Me.ActualizarEntidadPadreDataSetOrganismos()
                'Si existe lo modificamos
                oOrganismo = New ComponentesDeServidor.Entidades.Organismo
                ' The whole DataSet goes to UpdateOrganismo, including the EntidadPadre table
                ' prepared just above.
                oOrganismo.UpdateOrganismo(m_frmMeFormFichaOrganismo.IdEntidad, Me.m_dSetOrganismo, EstadoDeUsuario.UsuarioConectado)
                ' This makes the saved values the new baseline for the next comparison.
                Me.m_dSetOrganismo.AcceptChanges()
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            drOrganismo = Nothing
        End Try

    End Sub

    Private Function GuardarNuevoOrganismo() As Boolean
        Dim dTable As DataTable
        ' Six slots, filled in the same order as the columns added below, because Rows.Add maps
        ' them by position. Id_Entidad starts at 0 and is replaced with the id returned by
        ' InsertOrganismo.
        Dim alValoresCampos(5) As Object
        Dim iResult As Integer
        Dim oOrganismo As ComponentesDeServidor.Entidades.Organismo

        Try

            'Creamos el DataTable
            dTable = New DataTable
            'Id_Entidad
            dTable.Columns.Add(CAMPO_ID_ENTIDAD, Type.GetType("System.Int64"))
            alValoresCampos(0) = 0
            'NIF
            dTable.Columns.Add(CAMPO_NIF, Type.GetType("System.String"))
            alValoresCampos(1) = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNIF.Text.Trim

            'Observaciones
            dTable.Columns.Add(CAMPO_OBSERVACIONES, Type.GetType("System.String"))
            alValoresCampos(2) = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxObservaciones.Text.Trim

            'Nombre
            dTable.Columns.Add(CAMPO_NOMBRE, Type.GetType("System.String"))
            alValoresCampos(3) = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNombre.Text.Trim

            'Tipo
            dTable.Columns.Add(CAMPO_TIPO_ORGANISMO, Type.GetType("System.String"))
            alValoresCampos(4) = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinComboBoxTipos.SelectedValue

            ' Entidad Padre
            dTable.Columns.Add("Id_Entidad_Padre", Type.GetType("System.Int64"))
            alValoresCampos(5) = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue

            'Añadimos la fila
            dTable.Rows.Add(alValoresCampos)

            'Cargamos el DataSet con el DataTable
            Me.m_dSetOrganismo = New DataSet
            Me.m_dSetOrganismo.Tables.Add(dTable)

            'Actualizar Entidades padre
            Me.ActualizarEntidadPadreDataSetOrganismos()

            'Creamos el objeto Organismo para llamar al metodo InsertOrganismo
            oOrganismo = New ComponentesDeServidor.Entidades.Organismo

            'Llamamos al metodo para insertar el Organismo
            iResult = oOrganismo.InsertOrganismo(Me.m_dSetOrganismo, EstadoDeUsuario.UsuarioConectado)

            ' InsertOrganismo returns -1 when the organismo was not inserted; any other value is
            ' taken as the new entity id.
            If iResult <> -1 Then
                'Actualizamos el DataGrid de la ficha
                Me.m_dSetOrganismo.Tables(0).Rows(0).Item(CAMPO_ID_ENTIDAD) = iResult
                Me.m_dSetOrganismo.AcceptChanges()

                'Actualizamos el id del organismo
                Me.m_frmMeFormFichaOrganismo.IdEntidad = iResult

                'Cambiamos las propiedades del form
                Me.EstablecerPropiedadesFormulario("existente")

                'Devolvemos el resultado positivo
                GuardarNuevoOrganismo = True
            Else
                'Si hemos detectado un NIF o Código Fiscal repetido, anulamos el DataSet.
                Me.m_dSetOrganismo.RejectChanges()
                ' On failure the DataSet is dropped and IdEntidad is set back to -1. The function
                ' returns False, so the caller shows TextFalloAltaOrganismo.
                Me.m_dSetOrganismo.Dispose()
                Me.m_dSetOrganismo = Nothing
                'Establecemos que el IdEntidad es igual a menos uno
                Me.m_frmMeFormFichaOrganismo.IdEntidad = -1

            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function


    Private Sub ActualizarEntidadPadreDataSetOrganismos()
        Dim drEntidadPadre As DataRow
        Dim dEntidadPadre As DataTable

        Try
            'Si la tabla de EntidadPadre no existe en el DataSet la creamos
            If Me.m_dSetOrganismo.Tables("EntidadPadre") Is Nothing Then
                dEntidadPadre = New DataTable
                dEntidadPadre.TableName = "EntidadPadre"
                'Id_Entidad
                dEntidadPadre.Columns.Add(CAMPO_ID_ENTIDAD, Type.GetType("System.Int64"))
                'Id_Entidad_Padre
                dEntidadPadre.Columns.Add("Id_Entidad_Padre", Type.GetType("System.Int64"))

                Me.m_dSetOrganismo.Tables.Add(dEntidadPadre)
            End If

            'Actualizamos el DataSet
            If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue Is Nothing = False Then
                If Me.m_dSetOrganismo.Tables("EntidadPadre").Rows.Count > 0 Then
                    'Actualizamos
                    Me.m_dSetOrganismo.Tables("EntidadPadre").Rows(0).Item("Id_Entidad_Padre") = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue
                Else
                    'Creamos y añadimos
                    drEntidadPadre = Me.m_dSetOrganismo.Tables("EntidadPadre").NewRow
                    ' GuardarNuevoOrganismo calls this before the insert. For a new organismo
                    ' Id_Entidad here is therefore still -1, and only the parent id comes from the
                    ' combo.
                    drEntidadPadre.Item(CAMPO_ID_ENTIDAD) = Me.m_frmMeFormFichaOrganismo.IdEntidad
                    drEntidadPadre.Item("Id_Entidad_Padre") = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue
                    Me.m_dSetOrganismo.Tables("EntidadPadre").Rows.Add(drEntidadPadre)
                End If
            Else
                'Eliminamos el contenido de EntidadPadre
                If Me.m_dSetOrganismo.Tables("EntidadPadre").Rows.Count > 0 Then
                    ' The row is kept and its parent set to DBNull instead of being deleted, so
                    ' the update still receives the cleared parent. AllowDBNull is set first so
                    ' the column accepts the null.
                    Me.m_dSetOrganismo.Tables("EntidadPadre").Columns("Id_Entidad_Padre").AllowDBNull = True
                    Me.m_dSetOrganismo.Tables("EntidadPadre").Rows(0).Item("Id_Entidad_Padre") = DBNull.Value
                End If
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Private Sub CargaComboEntidadesDelegadas(ByVal dTableSource As DataTable)
        Try

            'Cargamos los datos de las Entidades Delegadas en el comboNifDelegado del formulario
            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.DataSource = dTableSource
            ' SelectedValue is therefore an Id_Entidad, the value stored as Id_Entidad_Padre. The
            ' source table needs Nombre and Id_Entidad columns.
            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.DisplayMember = CAMPO_NOMBRE
            Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.ValueMember = CAMPO_ID_ENTIDAD

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' NIF, name and type are required. When the parent combo is in Edition it also needs a
    ''' selection. A missing parent produces two messages: TextMessageIndicarEntidadPadre, then
    ''' TextFaltanDatos.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Try

            'Iniciamos el valor de retorno
            ComprobarCamposObligatorios = True

            'Comprobamos el NIF
            If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNIF.Text = "" Then
                ComprobarCamposObligatorios = False
            ElseIf Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNombre.Text = "" Then
                'Comprobamos el Nombre
                ComprobarCamposObligatorios = False
            ElseIf Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinComboBoxTipos.SelectedValue Is Nothing = True Then
                ComprobarCamposObligatorios = False
            End If
            'Comprobamos que el comboNifDelegado tenga indicado uno
            If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.CurrentEditionMode = Gui.EditionModes.NotMandatory Then
                If Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.comboNifDelegado.SelectedValue Is Nothing = True Then
                    Gui.Forms.WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageIndicarEntidadPadre"))
                    ComprobarCamposObligatorios = False
                End If
            End If
            If ComprobarCamposObligatorios = False Then
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString("TextFaltanDatos"))
            End If

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Builds the filter "( DEE.NIF = &lt;literal&gt; )" used by both lists. The NIF goes through
    ''' QueryLiteral.FromString of the DBCache database rather than being pasted in. The text is
    ''' taken as typed, without trimming.
    ''' </summary>
    Private Function DameFiltroConsulta() As String
        Try
            'Creamos la condición SQL
            DameFiltroConsulta = "( DEE.NIF = "

            'NIF
            DameFiltroConsulta &= Generic.Databases.Database.Item("DBCache").QueryLiteral.FromString(Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNIF.Text)

            DameFiltroConsulta &= " )"

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Any other sTipo does nothing. "existente" builds the title from the name box, so it must run
    ''' after the controls are filled. For FormId, IdEntidad 1532 gives "Organismo1532".
    ''' </summary>
    Private Sub EstablecerPropiedadesFormulario(ByVal sTipo As String)
        Try
            Select Case sTipo
                Case "nuevo"

                    'Cambiamos el título para mostrar el tipo de persona
                    Me.m_frmMeFormFichaOrganismo.EstablecerTitulo(Resources.ResourcesPool.GetString("TextNuevoOrganismo"))
                    Me.m_frmMeFormFichaOrganismo.Text = Resources.ResourcesPool.GetString("TextNuevoOrganismo")
                Case "existente"
                    'cambiamos el titulo de la ventana
                    Me.m_frmMeFormFichaOrganismo.EstablecerTitulo(Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNombre.Text)
                    Me.m_frmMeFormFichaOrganismo.Text = Me.m_frmMeFormFichaOrganismo.UcDatosOrganismo.WinTextBoxNombre.Text
                    'Cambiamos el formid
                    Me.m_frmMeFormFichaOrganismo.FormId = "Organismo" & Me.m_frmMeFormFichaOrganismo.IdEntidad

            End Select



        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' True restores the menus for read-only viewing; False disables them while editing or
    ''' creating. WinMenuEditarDatos is not touched here.
    ''' </summary>
    Private Sub MenuEdicion(ByVal bEdicion As Boolean)
        Try
            Me.m_frmMeFormFichaOrganismo.WinMenuEditarDirecciones.Enabled = bEdicion
            Me.m_frmMeFormFichaOrganismo.WinMenuEditarTelefonos.Enabled = bEdicion
            Me.m_frmMeFormFichaOrganismo.WinMenuEditarMails.Enabled = bEdicion
            Me.m_frmMeFormFichaOrganismo.WinMenuCambioNif.Enabled = bEdicion
            Me.m_frmMeFormFichaOrganismo.WinMenuVerDocumentos.Enabled = bEdicion
            Me.m_frmMeFormFichaOrganismo.WinMenuVerExpedientes.Enabled = bEdicion

            ' 2828: Conserje: Ocultar las siguientes opciones para TORTAFEN. 
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                Me.m_frmMeFormFichaOrganismo.WinMenuVerDocumentosDelegacion.Enabled = bEdicion
                Me.m_frmMeFormFichaOrganismo.WinMenuVerExpedientesDelegacion.Enabled = bEdicion
            End If
            Me.m_frmMeFormFichaOrganismo.WinMenuRefrescar.Enabled = bEdicion
            ' 2828: Conserje: Ocultar las siguientes opciones para TORTAFEN. 
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                Me.m_frmMeFormFichaOrganismo.WinMenuImprimirSobres.Enabled = bEdicion
            End If
            ' 2828: Conserje: Visualizar eliminar en TORTAFEN
            If ComponentesDeServidor.Constantes.TORNERA = True Then
                Me.m_frmMeFormFichaOrganismo.m_oWinMenuBorrar.Enabled = bEdicion
            End If
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            'Enviamos el error al servidor de error remoto.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

#End Region


End Class
