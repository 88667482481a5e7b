' Gives the architect record form its localisation keys, reads the current user's permissions into
' flag fields, and builds the grouped context menu whose items call into the form's code object.
' CargarPermisos fills the flags, and InitWXPContextMenu reads them once to set the Enabled state
' of the gated items, so the flags must be loaded before the menu is built; changing a flag
' afterwards does not reach items already created. The finished group is kept in m_WXPcontextMenu
' and handed out through WinContextMenu. Each click handler forwards to the matching method on
' m_oMeFormFichaArquitectoCode, and exceptions from that call become error boxes instead of
' propagating to the menu.
Partial Public Class FormFichaArquitecto
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider
    Implements ISolapa
    Implements IBuscador
#Region "Funciones propias de la forma"

#Region " Implementación del interface IResourceKeys "

    ''' <summary>
    ''' Only resource keys are assigned here, not texts; each control's visible text is looked up
    ''' from its key, so changing a key changes which resource text that control gets.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Key for the form's own text, set on the form itself rather than on a child control.
        ResourceKeyForText = "TextCol"

        ' The group box and its labels for registration data each get their own key, so every
        ' caption can be changed on its own.
        WinGroupBoxDColegiales.ResourceKeyForText = "TextDatosColegiales"
        WinLabelNumColegiado.ResourceKeyForText = "TextNumColegiado"
        WinLabelTipColegiado.ResourceKeyForText = "TextTipColegiado"
        WinLabelNumConSuperior.ResourceKeyForText = "TextNumConSuperior"
        WinLabelColOrigen.ResourceKeyForText = "TextColOrigen"
        WinLabelAlta.ResourceKeyForText = "TextAlta"
        WinLabelEstado.ResourceKeyForText = "TextColegiadoEstatusColegial"
        WinLabelDelegacion.ResourceKeyForText = "TextDelegacion"

        ' Check boxes and the two buttons take their captions through the same key property as the
        ' labels.
        WinCheckBoxHabilitado.ResourceKeyForText = "TextHabilitado"
        WinCheckBoxExtranjero.ResourceKeyForText = "TextExtranjero"
        WinLabelSituacion.ResourceKeyForText = "TextColegiadoEstatusLaboral"
        WinLabelGestionCobro.ResourceKeyForText = "TextGestionCobro"
        WinLabelCodOrigen.ResourceKeyForText = "TextCodOrigen"
        WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        WinButtonCancelar.ResourceKeyForText = "TextCancel"

        ' Labels for the current and previous registration numbers.
        WinLabelNColAnteriores.ResourceKeyForText = "TextNumColAnteriores"
        WinLabelColActual.ResourceKeyForText = "TextNumColActual"

        ' labelSuspendido is keyed here too, so it goes through the same lookup as the other
        ' controls.
        labelSuspendido.ResourceKeyForText = "TextVacio"
    End Sub

#End Region

#Region "Funciones Privadas"

    ''' <summary>
    ''' Fills the four permission flags from the logged-in user's permission set. When that set is
    ''' Nothing, only m_bPermisoGestionArquitecto is assigned, and it is set to True; the other
    ''' three flags keep whatever value they had before the call. Example: a user whose set grants
    ''' GestionDeArquitectos and GestionYRegistroDeDocumentos but nothing else ends with the
    ''' architect and document flags True and the economic and global-admin flags False.
    ''' </summary>
    Private Sub CargarPermisos()

        Try
            ' Checking for Nothing first keeps the four TienePermisosPara calls from failing on a
            ' missing permission set.
            If Not Seguridad.Permisos.PermisosUsuario Is Nothing Then
                'Gestion de arquitectos y arquitectos tecnicos
                m_bPermisoGestionArquitecto = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionDeArquitectos)

                'Comprobamos que el usuario tiene permiso para gestión economica
                m_bPermisoGestionEconomica = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestorEconomico)

                'Gestion de administradores globales
                m_bPermisoGestionAdministradorGlobal = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.AdministradorGlobal)
                'Comprobamos que el usuario tiene permiso para gestion de registro de documentos y libro de actas
                m_bPermisoGestionRegistroDocs = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionYRegistroDeDocumentos)
            Else
                ' With no permission set loaded, architect editing is allowed, which turns on
                ' every item that InitWXPContextMenu gates on this flag; items gated on
                ' m_bPermisoGestionRegistroDocs follow whatever that field already held.
                m_bPermisoGestionArquitecto = True
            End If
        Catch exceptionFatal As Generic.Log.LogSavedException
            ' A LogSavedException is shown with its own message and is not logged again, unlike
            ' the general case below.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            ' Any other exception is first sent to the remote log and then reported with only the
            ' default error text, so its own message does not reach the user.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#End Region

#Region "Preparación del WinXPContextMenu"

#Region "Propiedades y campos"

    'Construimos un menu contextual
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            ' Returns the group built by InitWXPContextMenu; until that method runs this is
            ' whatever the field held, and each later run replaces it with a new group.
            Return m_WXPcontextMenu
        End Get
    End Property
#End Region

#Region "Inicialización del ContextMenu"

    ''' <summary>
    ''' Builds a new WinXPContextMenuGroup from several WinXPContextMenu sections and stores it in
    ''' m_WXPcontextMenu, keeping most items in fields so other code can reach them later. Enabled
    ''' states are copied from the permission flags at this moment, so CargarPermisos has to run
    ''' first. Only m_bPermisoGestionArquitecto and m_bPermisoGestionRegistroDocs gate items here.
    ''' Because the method is Overridable, a derived form can replace the whole layout.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()

        Dim itemFichero As Gui.Forms.WinXPContextMenuItem

        'Inicialización general
        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup()


        'Menú-Datos basicos
        Dim WXPMenuDatosBasic As New Gui.Forms.WinXPContextMenu
        ' Each section gets a resource key for its title; AddMenuItem takes an item key and the
        ' handler to call on click, and returns the created item.
        WXPMenuDatosBasic.ResourceKeyForText = "TextDatosBasicos"

        Me.WinMenuEditarDatos = WXPMenuDatosBasic.AddMenuItem("TextEditarDatos", AddressOf Me.MenuEditarDatosPerYCol)
        ' Editing personal and registration data needs architect-management permission; the
        ' address, phone, e-mail and remarks items below get no Enabled assignment and keep the
        ' state AddMenuItem gives them.
        Me.WinMenuEditarDatos.Enabled = m_bPermisoGestionArquitecto

        Me.WinMenuEditarDirecciones = WXPMenuDatosBasic.AddMenuItem("TextEditarDir", AddressOf Me.MenuEditarDirecciones)
        Me.WinMenuEditarTelefonos = WXPMenuDatosBasic.AddMenuItem("TextEditarTel", AddressOf Me.MenuEditarTelefonos)
        Me.WinMenuEditarMails = WXPMenuDatosBasic.AddMenuItem("TextEditarMail", AddressOf Me.MenuEditarMails)

        Me.WinMenuEditarAvisos = WXPMenuDatosBasic.AddMenuItem("TextObservaciones", AddressOf Me.MenuEditarAvisos)
        Me.WinMenuCambioNif = WXPMenuDatosBasic.AddMenuItem("TextCambioNif", AddressOf Me.MenuCambioNif)

        ' Changing the NIF is gated on the same flag as data editing.
        Me.WinMenuCambioNif.Enabled = m_bPermisoGestionArquitecto

        ' The section is attached to the group only after all of its items have been added.
        m_WXPcontextMenu.AddContextMenu(WXPMenuDatosBasic)


        'Menu Editar Información Administrativa (Estado laboral, Estado Colegial y Estado Habilitado)
        Dim WXPMenuInformacionAdminist As New Gui.Forms.WinXPContextMenu
        WXPMenuInformacionAdminist.ResourceKeyForText = "TextInformacionAdministrativa"
        Me.WinMenuEditarEstatusLaboral = WXPMenuInformacionAdminist.AddMenuItem("TextEstadoLaboral", AddressOf Me.MenuEditarEstatusLaboral)
        Me.WinMenuEditarEstatusColegial = WXPMenuInformacionAdminist.AddMenuItem("TextEstadoColegial", AddressOf Me.MenuEditarEstatusColegial)
        WinMenuEditarEstatusHabilitado = WXPMenuInformacionAdminist.AddMenuItem("TextEstadoHabilitado", AddressOf MenuEditarEstatusHabilitado)
        ' The enabled-status item is gated on document-registration permission, not on architect
        ' management. Example: a user with GestionDeArquitectos but without
        ' GestionYRegistroDeDocumentos gets the data-editing item enabled and this item disabled.
        WinMenuEditarEstatusHabilitado.Enabled = m_bPermisoGestionRegistroDocs

        'Meto la hoja de habilitados para arquitectos
        WinMenuEditarObrasHabilitados = WXPMenuInformacionAdminist.AddMenuItem("TextObrasHabilitados", AddressOf MenuEditarObrasHabilitados)

        ' Works (obras) for enabled architects has no Enabled assignment, so only the
        ' enabled-status item in this section depends on a permission.
        m_WXPcontextMenu.AddContextMenu(WXPMenuInformacionAdminist)

        'Menu de Sociedades
        Dim WXPMenuSociedades As New Gui.Forms.WinXPContextMenu
        WXPMenuSociedades.ResourceKeyForText = "TextSociedades"
        ' No item in the companies section is gated on a permission flag.
        WinMenuEditarSociedades = WXPMenuSociedades.AddMenuItem("TextSociedadesArquitectos", AddressOf MenuEditarSociedades)
        WinMenuSeguros = WXPMenuSociedades.AddMenuItem("TextSeguros", AddressOf MenuSeguros) 'tenemos los seguros de la sociedad
        WinMenuRegistroSociedad = WXPMenuSociedades.AddMenuItem("TextRegistroMercantil", AddressOf MenuRegistroSociedad)
        m_WXPcontextMenu.AddContextMenu(WXPMenuSociedades)

        'Menu Documentacion-Sólo para el servidor
        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
            ' This group exists only when TORNERA is False. In that case
            ' WinMenuDocumentacion is not assigned here, so code that uses it must allow for it
            ' being unset.
            Dim WXPMenuDocumentacion As New Gui.Forms.WinXPContextMenu
            ' This is the only section given a Name, which makes it the one section that can be
            ' found by name.
            WXPMenuDocumentacion.Name = "WXPCtxtMenuDocumentacion"
            WXPMenuDocumentacion.ResourceKeyForText = "TextDocumentacion"
            Me.WinMenuDocumentacion = WXPMenuDocumentacion.AddMenuItem("TextDocumentacion", AddressOf Me.MenuDocumentacion)
            ' The picture key is set while the picture stays hidden, so the icon appears only if
            ' PictureVisible is turned on later.
            Me.WinMenuDocumentacion.PictureVisible = False
            Me.WinMenuDocumentacion.ResourceKeyForPicture = "imgIconoFichero"

            m_WXPcontextMenu.AddContextMenu(WXPMenuDocumentacion)
        End If

        'Menu de formacion
        Dim WXPMenuFormacion As New Gui.Forms.WinXPContextMenu
        WXPMenuFormacion.ResourceKeyForText = "TextFormacionEInhabilitaciones"

        Me.WinMenuEditarTitulos = WXPMenuFormacion.AddMenuItem("TextTitulos", AddressOf Me.MenuEditarTitulos)
        Me.WinMenuEditarEspecialidades = WXPMenuFormacion.AddMenuItem("TextEditarEspecialidades", AddressOf Me.MenuEditarEspecialidades)
        ' Editing specialities is gated on architect management; the titles, incompatibilities and
        ' sanctions items are not.
        Me.WinMenuEditarEspecialidades.Enabled = m_bPermisoGestionArquitecto
        Me.WinMenuEditarIncompatibilidades = WXPMenuFormacion.AddMenuItem("TextEditarIncompatibilidades", AddressOf Me.MenuEditarIncompatibilidades)
        Me.WinMenuEditarSanciones = WXPMenuFormacion.AddMenuItem("TextEditarSanciones", AddressOf Me.MenuEditarSanciones)

        m_WXPcontextMenu.AddContextMenu(WXPMenuFormacion)

        ' The training section is the only one also kept in a field, so other code can reach the
        ' section itself after the menu is built.
        Me.WXPMenuFormacion = WXPMenuFormacion

        'Menu de datos economicos
        Dim WXPMenuDatosEconomic As New Gui.Forms.WinXPContextMenu
        WXPMenuDatosEconomic.ResourceKeyForText = "TextInformacionEconomica"

        ' Personal discounts, charges and payments items carry no permission check here.
        Me.WinMenuEditarDescuentosPersonales = WXPMenuDatosEconomic.AddMenuItem("TextDescuentosPersonales", AddressOf Me.MenuEditarDescuentosPersonales)
        Me.WinMenuEditarCargos = WXPMenuDatosEconomic.AddMenuItem("TextCargos", AddressOf Me.MenuEditarCargos)
        Me.WinMenuEditarCobrosPagos = WXPMenuDatosEconomic.AddMenuItem("TextCobrosPagos", AddressOf Me.MenuEditarCobrosPagos)
        Me.WinMenuNuevaLiquidacion = WXPMenuDatosEconomic.AddMenuItem("TextMenuGestionEconomicaNuevoResumen", AddressOf MenuNuevaLiquidacion)
        ' Creating a new settlement needs document-registration permission, not the
        ' economic-management flag that CargarPermisos also fills.
        Me.WinMenuNuevaLiquidacion.Enabled = m_bPermisoGestionRegistroDocs

        m_WXPcontextMenu.AddContextMenu(WXPMenuDatosEconomic)


        'Construimos el menu de operaciones
        Dim WXPMenuOtros As New Gui.Forms.WinXPContextMenu
        WXPMenuOtros.ResourceKeyForText = "TextOtros"

        WinMenuRefrescar = WXPMenuOtros.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
        ' Refresh shows its icon, unlike the documentation item.
        WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        WinMenuRefrescar.PictureVisible = True

        'Vemos los expedientes (aunque en colegiados no deberiamos)
        WinMenuVerExpedientes = WXPMenuOtros.AddMenuItem("TextVerExpedientes", AddressOf MenuVerExpedientes)
        'Vemos los documentos añadidos
        WinMenuVerDocumentos = WXPMenuOtros.AddMenuItem("TextVerDocumentos", AddressOf MenuVerDocumentos)
        'Vemos las consultas en las que esta involucrado el colegiado
        WinMenuVerConsultas = WXPMenuOtros.AddMenuItem("TextConsultasRelacionadas", AddressOf MenuVerConsultas)
        'Vamos a gestionar los datos públicos
        WinMenuEditarDatosPublicos = WXPMenuOtros.AddMenuItem("TextDatosPublicos", AddressOf MenuEditarDatosPublicos)
        'Edicion de otros datos
        Me.WinMenuEditarOtrosDatos = WXPMenuOtros.AddMenuItem("TextServiciosContratados", AddressOf MenuDatosServiciosContratados)
        'Edicion de datos de proteccion de datos
        Me.WinMenuEditarProtecciondeDatos = WXPMenuOtros.AddMenuItem("TextProteccionDatos", AddressOf MenuEditarProtecciondeDatos)
        'Vemos los certificados
        WinMenuCertificados = WXPMenuOtros.AddMenuItem("TextCertificados", AddressOf MenuVerCertificados)
        'Certificado de colegiación
        WinMenuCertificadoColegiación = WXPMenuOtros.AddMenuItem("TextCertificadoColegiacion", AddressOf MenuCertificadoColegiacion)
        'Sacamos las etiquetas y sobres , si el usuario tiene permiso de gestión de arquitectos
        WinMenuImprimirSobres = WXPMenuOtros.AddMenuItem("TextImprimirSobres", AddressOf Me.MenuImprimirSobres)
        ' Envelope printing and the label printing below both follow the architect-management
        ' flag.
        WinMenuImprimirSobres.Enabled = m_bPermisoGestionArquitecto
        WinMenuImprimirEtiquetas = WXPMenuOtros.AddMenuItem("TextImprimirEtiquetas", AddressOf Me.MenuImprimirEtiquetas)
        WinMenuImprimirEtiquetas.Enabled = m_bPermisoGestionArquitecto

        ' The next and previous record items each carry their own arrow image key and show it.
        WinMenuColegiadoSiguiente = WXPMenuOtros.AddMenuItem("TextColegiadoSiguiente", AddressOf Me.MenuNextColegiado)
        WinMenuColegiadoSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
        WinMenuColegiadoSiguiente.PictureVisible = True

        WinMenuColegiadoAnterior = WXPMenuOtros.AddMenuItem("TextColegiadoAnterior", AddressOf Me.MenuPreviousColegiado)
        WinMenuColegiadoAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
        WinMenuColegiadoAnterior.PictureVisible = True

        'Acceso al test
        If Seguridad.Permisos.PermisosUsuario IsNot Nothing AndAlso Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.AdministradorGlobal) Then
            ' As in CargarPermisos, with no permission set loaded the test item is left out. The
            ' test item is not kept in a field, so nothing can enable, disable or remove it later.
            WXPMenuOtros.AddMenuItem("TextFormTest", AddressOf Test)
        End If

        ' The Otros section is added last among the sections, after all of its items, including
        ' the optional test item.
        m_WXPcontextMenu.AddContextMenu(WXPMenuOtros)

    End Sub

#End Region

#Region "Gestión de los clicks"

    ''' <summary>
    ''' Pattern shared by the handlers below: call the method of the same name on
    ''' m_oMeFormFichaArquitectoCode, show a LogSavedException with its message, and log any other
    ''' exception remotely before showing only the default error. sender and e are not used, so the
    ''' same handler can be wired to any item.
    ''' </summary>
    Protected Sub MenuEditarDatosPerYCol(ByVal sender As Object, _
                                       ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarDatosPerYCol()

        Catch exceptionFatal As Generic.Log.LogSavedException
            ' As in CargarPermisos, the message of an already logged exception is shown without
            ' logging it a second time.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            ' Logging comes before the message box, so the error is recorded even if the user
            ' leaves the box open.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Address editing is not gated by any permission where its item is created.
    ''' </summary>
    Protected Sub MenuEditarDirecciones(ByVal sender As Object, _
                                        ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarDirecciones()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEditarTelefonos(ByVal sender As Object, _
                                      ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarTelefonos()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEditarMails(ByVal sender As Object, _
                                  ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarMails()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to account editing with the same error handling as the other handlers.
    ''' </summary>
    Protected Sub MenuEditarCuentas(ByVal sender As Object, _
                                    ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarCuentas()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reached from the remarks item, which is keyed TextObservaciones although the forwarded
    ''' method is MenuEditarAvisos.
    ''' </summary>
    Protected Sub MenuEditarAvisos(ByVal sender As Object, _
                                   ByVal e As System.EventArgs)

        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarAvisos()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Private, unlike the other handlers, so derived forms cannot call it directly; clicks still
    ''' reach it through the delegate given to AddMenuItem.
    ''' </summary>
    Private Sub MenuCambioNif(ByVal sender As Object, _
                             ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaArquitectoCode.MenuCambioNif()
        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Sanctions editing has no permission gate on its item.
    ''' </summary>
    Protected Sub MenuEditarSanciones(ByVal sender As Object, _
                                  ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarSanciones()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The item that calls this is disabled unless architect-management permission was True when
    ''' the menu was built; the handler checks nothing itself.
    ''' </summary>
    Protected Sub MenuEditarEspecialidades(ByVal sender As Object, _
                                        ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarEspecialidades()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub


    Protected Sub MenuEditarCargos(ByVal sender As Object, _
                                  ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarCargos()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The only handler here that also catches BusinessException; its MessageForUser is shown as a
    ''' plain message rather than an error, and nothing is logged.
    ''' </summary>
    Protected Sub MenuEditarIncompatibilidades(ByVal sender As Object, _
                        ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarIncompatibilidades()
        Catch exceptionBusiness As Generic.ServiceComponents.BusinessException
            ' This catch has to stay before the general Exception catch; placed after it, business
            ' messages would be logged and replaced by the default error.
            Gui.Forms.WinMsgForm.ShowMsg(exceptionBusiness.MessageForUser)
        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Titles editing uses the shared pattern with no business-message handling.
    ''' </summary>
    Protected Sub MenuEditarTitulos(ByVal sender As Object, _
                                  ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarTitulos()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Reached from the works-for-enabled-architects item in the administrative section.
    ''' </summary>
    Protected Sub MenuEditarObrasHabilitados(ByVal sender As Object, _
                                  ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarObrasHabilitados()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Employment status and the registration status below both come from the administrative
    ''' section and carry no permission gate.
    ''' </summary>
    Protected Sub MenuEditarEstatusLaboral(ByVal sender As Object, _
                                           ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarEstatusLaboral()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    Protected Sub MenuEditarEstatusColegial(ByVal sender As Object, _
                                            ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarEstatusColegial()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to payment-status editing with the shared error handling.
    ''' </summary>
    Protected Sub MenuEditarEstatusPagos(ByVal sender As Object, _
                                         ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarEstatusPagos()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to MenuNuevaliquidacion; the different letter case of that name does not matter,
    ''' because Visual Basic binds names without regard to case.
    ''' </summary>
    Protected Sub MenuNuevaLiquidacion(ByVal sender As Object, _
                                         ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuNuevaliquidacion()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reached from the enabled-status item, which is disabled unless m_bPermisoGestionRegistroDocs
    ''' was True when the menu was built; the handler itself checks no permission.
    ''' </summary>
    Protected Sub MenuEditarEstatusHabilitado(ByVal sender As Object, _
                                                ByVal e As System.EventArgs)
        Try
            'Lanzamos el método 
            m_oMeFormFichaArquitectoCode.MenuEditarEstatusHabilitado()

        Catch exceptionFatal As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _
                                           exceptionFatal.Message)
        Catch exception As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exception)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#End Region

End Class
