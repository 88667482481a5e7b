Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor
Imports Gui.Forms
Imports Generic.Databases
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources
Imports Gui

Partial Public Class FormFichaArquitecto
    Inherits SolteVan.EvlaRex.Arquitectos.FormFichaArquitecto

#Region "Miembros"

    Private m_frmMeCode As FormFichaArquitectoCode
    Private m_bIdColegiadoNegativo As Boolean
    Friend m_bColegiadoAutorizado As Boolean
    Private m_iNumeroColegiadoPropietario As Integer

#End Region 'Miembros

#Region "Constructores"

    Public Sub New()

        MyBase.New()

        Try
            m_frmMeCode = New FormFichaArquitectoCode(Me)
            DoInit()

        Catch ex As LogSavedException
            ' This constructor shows the error instead of throwing, so the form is still built.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _
                                 ex.Message)
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Public Sub New(ByVal iIdColegiado As Integer)

        MyBase.New(iIdColegiado)

        Try
            ' Only negative ids set the flag; HabilitaMenu treats it as insertion mode.
            If iIdColegiado < 0 Then m_bIdColegiadoNegativo = True
            m_frmMeCode = New FormFichaArquitectoCode(Me)
            DoInit()

        Catch ex As LogSavedException
            ' Already logged, so it is passed on as is; other errors are logged once and wrapped.
            Throw ex
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Public Sub New(ByVal iIdColegiado As Integer, ByVal bAltaPropietario As Boolean)

        MyBase.New(iIdColegiado)

        Try
            ' Forced True whatever the id, so the wizards and contact menus are enabled for owner
            ' capture.
            m_bIdColegiadoNegativo = True
            m_frmMeCode = New FormFichaArquitectoCode(Me)
            DoInit()

            ' Set after DoInit, so DoInit and HabilitaMenu run without this value.
            m_bAltapropietario = bAltaPropietario

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try


    End Sub

#End Region 'Constructores


#Region "Inicialización del formulario."

    Private Sub DoInit()

        Try
            ' Comprobamos si el colegiado es el colegiado autorizado y si lo es
            ' no se permite dar de baja.
            m_frmMeCode.ComprobarSiEsColegiadoAutorizado(IdColegiado)
            ' HabilitaMenu reads m_bColegiadoAutorizado, so keep it after the authorisation check.
            HabilitaMenu()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub


#End Region 'Inicialización del formulario

#Region "Código de Eventos."


    Protected Overrides Sub FormFichaArquitecto_Load(ByVal sender As Object, _
                                                     ByVal e As System.EventArgs)
        Dim iIdEntidadArquitecto As Integer
        Dim iIdPropietario As Integer


        Try
            ' Llamamos al método padre de forma explícita ya que el metodo heredado
            ' es abstract.
            MyBase.FormFichaArquitecto_Load(sender, e)

            Try
                ' On failure the id stays 0, so this alone never selects the reduced layout.
                iIdEntidadArquitecto = Database.Item("DBCentral").GetScalarFromQuery(SolteVan.TorneRa.Consultas.dbCmdSelectEntidadArqAutorizado)
            Catch ex As Exception
                ' No existe tal preferencia.
            End Try
            Try
                ' On failure the id stays 0, which counts as no owner on file.
                iIdPropietario = Database.Item("DBCentral").GetScalarFromQuery(SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDatosInicialesPropietario)
            Catch ex As Exception
                ' No existe tal preferencia.
            End Try

            ' Reduced owner-capture layout only when the authorised-entity id is negative and no
            ' owner is on file. A failed entity query leaves the id at 0, which is not negative,
            ' so the full layout is shown.
            If iIdEntidadArquitecto < 0 And iIdPropietario = 0 Then
                WinGroupBoxDColegiales.Visible = False
                ' With the panel 40 high, 172 + 40 = 212 keeps it inside the 250-high form.
                WinRoundPanel1.Top = 172
                Me.Height = 250
                Me.Width = 745
                ' Cancel is off so the owner record cannot be skipped on first run.
                WinButtonCancelar.Enabled = False
                WinRoundPanel1.Visible = True

                ' Llamamos a la comprobación de menus iniciales ya que estamos utilizando
                ' el ficha arquitecto para alta de propietarios, por tanto para dar de alta
                ' el propietario no se ha de visualizar menú de carácter administrativo y se ha de obligar
                ' generar para obligar a rellenar los datos propios del estudio.
                HabilitaMenusIniciales(False)

            Else
                ' Llamamos a la comprobación de menus iniciales ya que estamos utilizando
                ' el ficha arquitecto para alta de propietarios, por tanto para dar de alta
                ' el propietario no se ha de visualizar menú de carácter administrativo y se ha de obligar
                ' generar para obligar a rellenar los datos propios del estudio.
                HabilitaMenusIniciales(True)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Protected Overrides Sub WinButtonAceptar_Click(ByVal sender As Object, _
                                                   ByVal e As System.EventArgs)


        Dim iIdPropietario As Integer
        Dim dbCmdDatosInicialesPropietario As IDbCommand
        Dim dbCmdInsertDatoPropietarioCompleto As IDbCommand

        Try
            ' Llamamos al método padre de forma explícita ya que el métrodo heredado
            ' es abstract, ya que se de daría un error de duplicidad ya que se realizan
            ' las mismas comprobaciones por duplicado.
            MyBase.WinButtonAceptar_Click(sender, e)

            ' Nothing further happens unless the base handler left the mandatory fields flagged as
            ' filled.
            If m_bCamposObligatoriosRellenos Then
                ' Una vez que se han guardado los datos propios del propietario del estudio
                ' es necesario que cargue los menu y se posibilite la funcionalidad de Coaegrama.
                dbCmdDatosInicialesPropietario = ComponentesDeServidor.Consultas.dbCmdSelectDatosInicialesPropietario
                ' Re-read after the base save; the preference is written and the form closed only
                ' while no owner is found.
                iIdPropietario = Database.Item("DBCentral").GetScalarFromQuery(dbCmdDatosInicialesPropietario)
                If iIdPropietario = 0 Then
                    ' Actualizamos la Preferencia Propietario Completo.
                    dbCmdInsertDatoPropietarioCompleto = ComponentesDeServidor.Consultas.dbCmdInsertAtributoPreferencias("DatosPropietarioCompletos", "1")
                    Database.Item("DBCentral").ExecuteQuery(dbCmdInsertDatoPropietarioCompleto)

                    ' Llamamos a la comprobación de menus iniciales ya que estamos utilizando
                    ' el ficha arquitecto para alta de propietarios, por tanto para dar de alta
                    ' el propietario no se ha de visualizar menú de carácter administrativo y se ha de obligar
                    ' generar para obligar a rellenar los datos propios del estudio.
                    HabilitaMenusIniciales(True)
                    ' Set before Close so a ShowDialog caller receives OK.
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


#End Region 'Código de Eventos.

#Region "Definición de menú contextual"


    Protected Overrides Sub InitWXPContextMenu()

        Dim wxpMenu As WinXPContextMenu
        Dim wxpMenuItem As WinXPContextMenuItem = Nothing

        Try
            ' Creamos un menú contextual.
            m_WXPcontextMenu = New WinXPContextMenuGroup
            wxpMenu = New WinXPContextMenu

            ' Establecemos el título.
            wxpMenu.ResourceKeyForText = "TextDatosBasicos"

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuEditarDatos = wxpMenu.AddMenuItem("TextEditarDatos", New System.EventHandler(AddressOf MenuEditarDatosPerYCol))
            ' Enabled only while the current user's entity id converts to a negative number, e.g.
            ' -1 gives -1.0.
            WinMenuEditarDatos.Enabled = (CType(EstadoDeUsuario.IdEntidadUsuario, Double) < 0)

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuEditarDirecciones = wxpMenu.AddMenuItem("TextDirecciones", New System.EventHandler(AddressOf MenuEditarDirecciones))

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuEditarTelefonos = wxpMenu.AddMenuItem("TextTelefonos", New System.EventHandler(AddressOf MenuEditarTelefonos))

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuEditarMails = wxpMenu.AddMenuItem("TextMails", New System.EventHandler(AddressOf MenuEditarMails))

            ' Insertamos el submenu.
            m_WXPcontextMenu.AddContextMenu(wxpMenu)

            ' Creamos un nuevo submenú asociado al principal.
            wxpMenu = New WinXPContextMenu


            ' Establecemos el título.
            wxpMenu.ResourceKeyForText = "TextInformacionAdministrativa"

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuEditarEstatusLaboral = wxpMenu.AddMenuItem("TextEstadoLaboral", New System.EventHandler(AddressOf MenuEditarEstatusLaboral))

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuEditarEstatusColegial = wxpMenu.AddMenuItem("TextEstadoColegial", New System.EventHandler(AddressOf MenuEditarEstatusColegial))

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuEditarSociedades = wxpMenu.AddMenuItem("TextSociedadesArquitectos", New System.EventHandler(AddressOf MenuEditarSociedades))

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuEditarEstatusHabilitado = wxpMenu.AddMenuItem("TextEstadoHabilitado", New System.EventHandler(AddressOf MenuEditarEstatusHabilitado))

            ' Insertamos el submenu.
            m_WXPcontextMenu.AddContextMenu(wxpMenu)

            ' Creamos un nuevo submenú asociado al principal. 
            wxpMenu = New WinXPContextMenu

            ' Establecemos el título.
            wxpMenu.ResourceKeyForText = "TextVacio"

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuVerExpedientes = wxpMenu.AddMenuItem("TextVerExpedientes", New System.EventHandler(AddressOf MenuVerExpedientes))

            ' Creamos, asociamos, e insertamos en el menú un elemento.
            WinMenuVerDocumentos = wxpMenu.AddMenuItem("TextVerDocumentos", New System.EventHandler(AddressOf MenuVerDocumentos))

            ' Asignamos los iconos por defecto, aunque se puede cambiar esta propiedad
            ' de forma explícita.
            WinMenuVerExpedientes.ResourceKeyForPicture = "imgPequeExpediente"
            ' The icon is shown only when this is also set.
            WinMenuVerExpedientes.PictureVisible = True

            WinMenuVerDocumentos.ResourceKeyForPicture = "imgPequeDocumento"
            WinMenuVerDocumentos.PictureVisible = True
            ' Insertamos el submenu.
            m_WXPcontextMenu.AddContextMenu(wxpMenu)

            ' Creamos un nuevo submenú asociado al principal. 
            wxpMenu = New WinXPContextMenu

            ' Establecemos el título.
            wxpMenu.ResourceKeyForText = "TextVacio"

            ' Creamos, asociamos, e insertamos en swl menú un elemento.
            WinMenuCrearUsuario = wxpMenu.AddMenuItem("TextCrearUsuario", New System.EventHandler(AddressOf MenuCrearUsuarioDelSistema))

            ' Insertamos el submenu.
            m_WXPcontextMenu.AddContextMenu(wxpMenu)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try


    End Sub

    ''' <summary>
    ''' The menu items set here must already exist when this runs.
    ''' </summary>
    Protected Friend Sub HabilitaMenu()

        Try
            ' Los asistentes de GENERAG sólo estarán accesibles para inserción.
            TablesManager1.Enabled = m_bIdColegiadoNegativo

            ' Contact menus open for new records or for the authorised colegiado.
            WinMenuEditarDirecciones.Enabled = m_bIdColegiadoNegativo Or m_bColegiadoAutorizado
            WinMenuEditarTelefonos.Enabled = m_bIdColegiadoNegativo Or m_bColegiadoAutorizado
            WinMenuEditarMails.Enabled = m_bIdColegiadoNegativo Or m_bColegiadoAutorizado

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region 'Definición de menú contextual

#Region "Controles"

    ''' <summary>
    ''' False opens the base edit-data handler at once and turns off the project and document menus;
    ''' True only turns those menus back on.
    ''' </summary>
    Public Sub HabilitaMenusIniciales(ByVal bTipoHabilitacion As Boolean)
        Dim efe As EventArgs
        Dim valor
        Try
            If Not (bTipoHabilitacion) Then
                ' Cuando se cargue el formulario por primera vez se ha de editar los datos del estudio
                ' por tanto no se ha de considerar esta opción de menú, ya que no hay datos del propietario
                ' que visualizar.
                MyBase.MenuEditarDatosPerYCol(valor, efe)
            End If
            ' Projects and documents stay unavailable until the owner data is saved.
            WinMenuVerExpedientes.Enabled = bTipoHabilitacion
            WinMenuVerDocumentos.Enabled = bTipoHabilitacion

        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub


    Protected Overridable Function ComprobarCamposObligatoriosTorneRa() As Boolean
        Try
            ' Errors are wrapped in the same way as the rest of this form.
            Return MyBase.ComprobarCamposObligatorios()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function


    ''' <summary>
    ''' Empty override: the base implementation is not run for this form.
    ''' </summary>
    Protected Overrides Sub UpdateDefaultButton()

    End Sub


    Protected Sub MenuCrearUsuarioDelSistema(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Uses the NIF as currently typed in the form.
            m_frmMeCode.MenuCrearUsuarioDelSistema(IdEntidad, UcDatosPersona1.WinTextBoxNIF.Text)

        Catch ex As LogSavedException
            ' Errors are shown here because no caller catches exceptions from a menu handler.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _
                                 ex.Message)
        Catch ex As Exception
            ' Se logea el error.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region 'Controles

End Class
