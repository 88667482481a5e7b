' Windows form that shows and edits a document's economic data, while almost all of the work
' happens in a FormDatosEconomicosCode instance held in m_oFormCode. The constructor with
' arguments stores the document ids in that code object, builds the grouped context menu from
' them, creates the designer controls and then assigns resource keys. The id properties read and
' write fields of the code object rather than the form. Every menu, button and grid handler
' forwards to the code object inside one error pattern: a LogSavedException shows its message, and
' any other exception is sent to the remote log before a generic error is shown.
Partial Public Class FormDatosEconomicos
    Inherits Gui.Forms.WinForm
    Implements Gui.Forms.IContextMenuProvider
    Implements Generic.Resources.IResourceKeys

#Region "Public Events"

    ''' <summary>
    ''' Raised from the Activated handler with the expediente and document ids held in the code
    ''' object and the form's Name, so handlers receive the document currently shown in this form.
    ''' </summary>
    Public Event FormFocoDatosEconomicosAExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

#End Region

#Region " Delegados "

    ''' <summary>
    ''' Parameterless callbacks a caller attaches through BeforeCloseActionDelegate and
    ''' FinalizingDelegate; the properties below store them in m_dlgBeforeCloseAction and
    ''' m_dlgFinalizingAction.
    ''' </summary>
    Public Delegate Sub BeforeCloseAction()
    Public Delegate Sub FinalizingAction()

#End Region

#Region " Componentes "

    ''' <summary>
    ''' Code object that holds the document ids and performs every action of the form. WithEvents
    ''' lets m_oFormCode_FormShow receive its FormShow event, and because Init assigns a new
    ''' instance, Visual Basic moves that Handles subscription to the new object.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormDatosEconomicosCode
    ''' <summary>
    ''' Grouped context menu handed out by WinContextMenu. InitWinXPContextMenu creates it from
    ''' scratch, so running that method again drops the previous groups and reassigns every item
    ''' field.
    ''' </summary>
    Protected Friend m_WinXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    ''' <summary>
    ''' Document code kept on the form itself, not in the code object; Init removes all spaces
    ''' before storing it.
    ''' </summary>
    Private m_sDocumentoCodigo As String
    ''' <summary>
    ''' Becomes True only when the Load handler's call into the code object returns without
    ''' throwing; a failed load leaves it False.
    ''' </summary>
    Private m_bLoaded As Boolean
    ''' <summary>
    ''' Storage behind the two delegate properties; being Friend, code elsewhere in the assembly can
    ''' also set these fields directly.
    ''' </summary>
    Friend m_dlgBeforeCloseAction As FormDatosEconomicos.BeforeCloseAction
    Friend m_dlgFinalizingAction As FormDatosEconomicos.FinalizingAction
#End Region

    Public Property FinalizingDelegate() As FormDatosEconomicos.FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal Value As FormDatosEconomicos.FinalizingAction)
            m_dlgFinalizingAction = Value
        End Set
    End Property

    Public Property BeforeCloseActionDelegate() As FormDatosEconomicos.BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal Value As FormDatosEconomicos.BeforeCloseAction)
            m_dlgBeforeCloseAction = Value
        End Set
    End Property

#Region " Propiedades de Código "

    ''' <summary>
    ''' The id properties from here on hold no state of their own: each get and set goes straight to
    ''' a field of m_oFormCode, so a value set here is the value the code object works with when it
    ''' runs menu and button actions.
    ''' </summary>
    Public Property IdExpediente() As Integer
        Get
            Return Me.m_oFormCode.m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            Me.m_oFormCode.m_iIdExpediente = Value
        End Set
    End Property

    Public Property IdDocumento() As Integer
        Get
            Return Me.m_oFormCode.m_iIdDocumento
        End Get
        Set(ByVal Value As Integer)
            Me.m_oFormCode.m_iIdDocumento = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the id properties, this value lives on the form. Setting it here stores the text as
    ''' given, so ' AB 1' stays with its spaces, whereas Init would store 'AB1'.
    ''' </summary>
    Public Property DocumentoCodigo() As String
        Get
            Return m_sDocumentoCodigo
        End Get
        Set(ByVal Value As String)
            m_sDocumentoCodigo = Value
        End Set
    End Property

    Public Property IdTipoTrabajo() As Integer
        Get
            Return Me.m_oFormCode.m_iIdTipoTrabajoDocumento
        End Get
        Set(ByVal Value As Integer)
            Me.m_oFormCode.m_iIdTipoTrabajoDocumento = Value
        End Set
    End Property
    Public Property IdTituloDocumento() As Integer
        Get
            Return Me.m_oFormCode.m_iIdTituloDocumento
        End Get
        Set(ByVal Value As Integer)
            Me.m_oFormCode.m_iIdTituloDocumento = Value
        End Set
    End Property
    Public Property EnvioCompleto() As Integer
        Get
            Return Me.m_oFormCode.m_iIdEnvioCompleto
        End Get
        Set(ByVal Value As Integer)
            Me.m_oFormCode.m_iIdEnvioCompleto = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed as the server TiposFormatos enum. Its value at the moment the menu is built decides
    ''' whether the accept and withdraw group exists, so changing it later does not add or remove
    ''' that group unless InitWinXPContextMenu runs again.
    ''' </summary>
    Public Property TipoFormato() As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos
        Get
            Return Me.m_oFormCode.m_iIdTipoFormato
        End Get
        Set(ByVal Value As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos)
            Me.m_oFormCode.m_iIdTipoFormato = Value
        End Set
    End Property
    Public Property DelegacionTramite() As Integer
        Get
            Return Me.m_oFormCode.m_iIdDelegacionTramite
        End Get
        Set(ByVal Value As Integer)
            Me.m_oFormCode.m_iIdDelegacionTramite = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads fecha_entrada from the first row of the Conceptos_Economicos_Info_Documento table in
    ''' the code object's m_dSetConceptosInfo. The AndAlso chain checks the dataset, then the table,
    ''' then the row count, so a missing dataset, a missing table or an empty table never reaches
    ''' Rows(0) and yields the fallback instead.
    ''' </summary>
    Public ReadOnly Property FechaEntradaDocumento() As Date
        Get
            If Not Me.m_oFormCode.m_dSetConceptosInfo Is Nothing AndAlso _
               Not Me.m_oFormCode.m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento") Is Nothing AndAlso _
               Me.m_oFormCode.m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows.Count > 0 Then
                ' Only the first row is read, even when the table holds several; the Object
                ' returned by Item is converted to Date on return.
                Return Me.m_oFormCode.m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Documento").Rows(0).Item("fecha_entrada")
            Else
                ' The fallback is a string that Visual Basic converts to Date on return, so
                ' callers get that fixed date whenever no info row is loaded.
                Return "01/01/1900"
            End If
        End Get
    End Property


#End Region

#Region " Constructores "

    ''' <summary>
    ''' Parameterless constructor: it creates the code object and the designer controls but does not
    ''' call Init. The ids therefore read 0 until they are set through the properties, and this
    ''' constructor neither builds the context menu nor assigns resource keys.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.m_oFormCode = New FormDatosEconomicosCode(Me)

        ' Llamada necesaria para el diseñador.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Main constructor. The code object created here exists before Init runs; Init then creates
    ''' the instance the form keeps, fills in the ids, builds the menu and the controls. The
    ''' sDocumentoCodigo argument arrives in Init as sCodigoExpediente.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, _
                   ByVal iIdDocumento As Integer, _
                   ByVal sDocumentoCodigo As String, _
                   ByVal iTipoTrabajoDocumento As Integer, _
                   ByVal FormatoDocumento As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos, _
                   ByVal iEnvioCompleto As Integer, _
                   ByVal iIdTituloDocumento As Integer, _
                   ByVal iIdDelegacionTramite As Integer)
        MyBase.New()

        Me.m_oFormCode = New FormDatosEconomicosCode(Me)
        Try
            ' Outer guard around Init, using the same two-branch pattern found in every handler of
            ' this form: a LogSavedException only shows its message, while anything else is first
            ' sent to the remote log.
            Init(iIdExpediente, iIdDocumento, sDocumentoCodigo, iTipoTrabajoDocumento, FormatoDocumento, iEnvioCompleto, iIdTituloDocumento, iIdDelegacionTramite)
        Catch oExc As Generic.Log.LogSavedException

            ' No logging call is made for a LogSavedException; its Message is shown next to the
            ' default error text.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            ' Any other exception is written to the remote log first, then a generic error dialog
            ' with no detail is shown.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The order matters. The ids must be written into the code object before InitWinXPContextMenu,
    ''' because the menu reads the document title id and the format from it. SetResourceKeys must
    ''' follow InitializeComponent, because it sets properties on the form's controls.
    ''' </summary>
    Private Sub Init(ByVal Id_Expediente As Integer, _
                     ByVal Id_Documento As Integer, _
                     ByVal sCodigoExpediente As String, _
                     ByVal iIdTipoTrabajoDocumento As Integer, _
                     ByVal iFormatoDocumento As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos, _
                     ByVal iEnvioCompleto As Integer, _
                     ByVal iIdTituloDocumento As Integer, _
                     ByVal iIdDelegacionTramite As Integer)

        Try
            ' Se inicializa el menú contextual vacío
            Me.m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

            ' Replace removes every space, not only those at the ends: 'AB 12 C' is stored as
            ' 'AB12C'.
            Me.m_sDocumentoCodigo = Replace(sCodigoExpediente, " ", "")

            ' A fresh code object replaces the one the constructor created; all ids below go into
            ' this instance, the one the form keeps afterwards.
            Me.m_oFormCode = New FormDatosEconomicosCode(Me)

            ' These are the same fields the id properties expose, so after Init the properties
            ' return the constructor's arguments.
            Me.m_oFormCode.m_iIdExpediente = Id_Expediente
            Me.m_oFormCode.m_iIdDocumento = Id_Documento
            Me.m_oFormCode.m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
            Me.m_oFormCode.m_iIdTituloDocumento = iIdTituloDocumento
            Me.m_oFormCode.m_iIdTipoFormato = iFormatoDocumento
            Me.m_oFormCode.m_iIdEnvioCompleto = iEnvioCompleto
            Me.m_oFormCode.m_iIdDelegacionTramite = iIdDelegacionTramite

            ' Runs before InitializeComponent; it works only on the menu objects it creates
            ' itself, not on designer controls.
            Me.InitWinXPContextMenu()

            ' Llamada necesaria para el diseñador.
            Me.InitializeComponent()

            ' Claves de recursos

            Me.SetResourceKeys()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region

#Region " Menú contextual "
    ''' <summary>
    ''' Item references filled in by InitWinXPContextMenu, which code outside the builder can use to
    ''' reach single entries. Items that belong to optional groups stay Nothing when their group is
    ''' not built.
    ''' </summary>
    Protected Friend WinMenuEditarInfo As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuPorcentajesColegiadosEquitativos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuInfoConfirmar As Gui.Forms.WinXPContextMenuItem
    Friend WinMenuRevisionAdm As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuPrevisualizarConceptos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuGenerarConceptos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuBaremacion As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuVisado As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuAvisosColegiado As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem

    Protected Friend WinMenuEliminarMinuta As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuEditarResena As Gui.Forms.WinXPContextMenuItem


    ' Ir A...
    Protected Friend WinMenuSiguiente As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuAnterior As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuExpediente As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuDocumento As Gui.Forms.WinXPContextMenuItem

    ' Menu aceptado y retirados
    Protected Friend WinMenuImprimirAcepta As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuAceptar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuDesAceptar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuRetirar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuRetirarAceptar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuverAcepta As Gui.Forms.WinXPContextMenuItem

    ''' <summary>
    ''' Implements IContextMenuProvider by returning whatever m_WinXPcontextMenu holds at that
    ''' moment; the parameterless constructor does not set it.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds up to six groups in display order: go-to links, economic concepts, tramitacion,
    ''' avisos, accept and withdraw, and navigation. Each AddMenuItem call takes a resource key for
    ''' the text and an EventHandler wired to a handler of this form, and returns the item, which is
    ''' kept in a field. It reads m_iIdTituloDocumento and m_iIdTipoFormato from the code object, so
    ''' those must be set before it runs.
    ''' </summary>
    Protected Overridable Sub InitWinXPContextMenu()
        Try
            ' Se inicializa el menú contextual vacío
            Me.m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

            Dim oDefault As Gui.Forms.WinXPContextMenu
            Dim oEconomicos As Gui.Forms.WinXPContextMenu
            Dim oTramitacion As Gui.Forms.WinXPContextMenu
            Dim oAvisos As Gui.Forms.WinXPContextMenu
            Dim oAceptado As Gui.Forms.WinXPContextMenu
            Dim oIrA As Gui.Forms.WinXPContextMenu

            ' The first group, with the TextVacio title key, holds the links to the expediente and
            ' to the document.
            oDefault = New Gui.Forms.WinXPContextMenu
            oDefault.ResourceKeyForText = "TextVacio"
            ' Documentos relacionados
            WinMenuExpediente = oDefault.AddMenuItem("TextIraExpediente", New EventHandler(AddressOf MenuIraExpediente))
            ' A title id of 219 changes only the text key of this item, to TextIraEncargo; both
            ' branches wire the same MenuIraDocumento handler.
            If Me.m_oFormCode.m_iIdTituloDocumento = 219 Then
                WinMenuDocumento = oDefault.AddMenuItem("TextIraEncargo", New EventHandler(AddressOf MenuIraDocumento))
            Else
                WinMenuDocumento = oDefault.AddMenuItem("TextIraDocumento", New EventHandler(AddressOf MenuIraDocumento))
            End If
            ' Pictures are set after the branch, so they apply whichever text key was chosen.
            WinMenuExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            WinMenuExpediente.PictureVisible = True
            WinMenuDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            WinMenuDocumento.PictureVisible = True

            ' Documentos relacionados
            m_WinXPcontextMenu.AddContextMenu(oDefault)

            ' Seven items in this order: edit info, equal percentages for colegiados, delete
            ' minuta, edit resena, preview, confirm and generate.
            oEconomicos = New Gui.Forms.WinXPContextMenu
            oEconomicos.ResourceKeyForText = "TextConceptosEconomicos"
            WinMenuEditarInfo = oEconomicos.AddMenuItem("TextMenuConceptosEconomicosEditarInfo", New EventHandler(AddressOf Me.EditarConceptosEconomicosInfoColegiados))
            WinMenuPorcentajesColegiadosEquitativos = oEconomicos.AddMenuItem("TextMenuConceptosEconomicosPorcentajesColegiadosEquitativos", New EventHandler(AddressOf Me.PorcentajesColegiadosEquitativos))
            WinMenuEliminarMinuta = oEconomicos.AddMenuItem("TextEliminarMinuta", New EventHandler(AddressOf Me.MenuEliminarMinuta))
            WinMenuEditarResena = oEconomicos.AddMenuItem("TextEditarResena", New EventHandler(AddressOf Me.MenuEditarResena))
            WinMenuPrevisualizarConceptos = oEconomicos.AddMenuItem("TextMenuConceptosEconomicosPrevisualizarConceptos", New EventHandler(AddressOf Me.ConceptosEconomicosPrevisualizar))
            WinMenuInfoConfirmar = oEconomicos.AddMenuItem("TextMenuConceptosEconomicosInfoConfirmar", New EventHandler(AddressOf Me.ConceptosEconomicosInfoConfirmar))
            WinMenuGenerarConceptos = oEconomicos.AddMenuItem("TextMenuConceptosEconomicosGenerarConceptos", New EventHandler(AddressOf Me.ConceptosEconomicosGenerar))
            m_WinXPcontextMenu.AddContextMenu(oEconomicos)

            oTramitacion = New Gui.Forms.WinXPContextMenu
            oTramitacion.ResourceKeyForText = "TextMenuTramitacion"
            ' The item text key is TextDatosTecnicos, and its handler MuestraBaremacion calls
            ' MuestraDatosTecnicos on the code object.
            WinMenuBaremacion = oTramitacion.AddMenuItem("TextDatosTecnicos", New EventHandler(AddressOf Me.MuestraBaremacion))
            WinMenuBaremacion.ResourceKeyForPicture = "Imgcorrectomenu"
            ' WinMenuVisado is created only when TORNERA is not set; otherwise it stays
            ' Nothing.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Submenu visado
                WinMenuVisado = oTramitacion.AddMenuItem("TextVisado", New EventHandler(AddressOf Me.MuestraVisado))
                WinMenuVisado.ResourceKeyForPicture = "Imgcorrectomenu"
            End If

            ' Se hace el menu de baremacion
            m_WinXPcontextMenu.AddContextMenu(oTramitacion)

            ' When TORNERA is set, the avisos, accept/withdraw and go-to groups are not
            ' built. WinMenuAvisosColegiado, WinMenuSiguiente, WinMenuAnterior, WinMenuRefrescar
            ' and the accept item fields then stay Nothing, so code using them has to check for
            ' Nothing first.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

                ' The group title and its single item share the TextAvisos key.
                oAvisos = New Gui.Forms.WinXPContextMenu
                oAvisos.ResourceKeyForText = "TextAvisos"
                WinMenuAvisosColegiado = oAvisos.AddMenuItem("TextAvisos", New EventHandler(AddressOf Me.MenuAvisosColegiado))
                ' Se hace el menu de avisos
                m_WinXPcontextMenu.AddContextMenu(oAvisos)

                ' The accept and withdraw group is built only for documents whose format is
                ' Fisico. With any other TiposFormatos value its six item fields stay Nothing,
                ' even when TORNERA is off.
                If Me.m_oFormCode.m_iIdTipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Fisico Then
                    '-------------------------------------------------------------------------------------------------------------------------
                    ' Menu contextual ACEPTADO - RETIRADO
                    '-------------------------------------------------------------------------------------------------------------------------
                    oAceptado = New Gui.Forms.WinXPContextMenu
                    oAceptado.ResourceKeyForText = ""
                    Me.WinMenuRetirarAceptar = oAceptado.AddMenuItem("TextAceptarRetirar", New EventHandler(AddressOf Me.AceptarRetirar))
                    Me.WinMenuRetirar = oAceptado.AddMenuItem("TextRetirar", New EventHandler(AddressOf Me.Retirar))
                    Me.WinMenuAceptar = oAceptado.AddMenuItem("TextRegistrarAcepta", New EventHandler(AddressOf Me.InsertarAceptadoNavision))
                    ' A picture key is assigned but PictureVisible is False, so the icon stays
                    ' hidden until something sets it to True.
                    WinMenuAceptar.ResourceKeyForPicture = "ImgPequeConfirmado"
                    WinMenuAceptar.PictureVisible = False
                    ' Registering and undoing both end in the code object's
                    ' InsertarAceptadoNavision and differ only in the integer that is passed.
                    Me.WinMenuDesAceptar = oAceptado.AddMenuItem("TextAnularAceptar", New EventHandler(AddressOf Me.DeshacerAceptadoNavision))
                    ' Viewing and printing both call the code object's ImprimirAcepta, with False
                    ' and True respectively.
                    Me.WinMenuverAcepta = oAceptado.AddMenuItem("TextVerAcepta", New EventHandler(AddressOf Me.VerAcepta))
                    Me.WinMenuImprimirAcepta = oAceptado.AddMenuItem("TextImprimirAcepta", New EventHandler(AddressOf Me.ImprimirAcepta))

                    m_WinXPcontextMenu.AddContextMenu(oAceptado)
                End If
                ' Fin menu contextual ACEPTADO - RETIRADO
                '-------------------------------------------------------------------------------------------------------------------------

                oIrA = New Gui.Forms.WinXPContextMenu
                oIrA.ResourceKeyForText = "TextVacio"
                ' Navigation group: Anterior and Siguiente get arrow pictures and Refrescar gets
                ' the refresh picture, and all three are made visible.
                WinMenuSiguiente = oIrA.AddMenuItem("TextDocumentoSiguiente", New EventHandler(AddressOf Me.MenuSiguiente))
                WinMenuAnterior = oIrA.AddMenuItem("TextDocumentoAnterior", New EventHandler(AddressOf Me.Menuanterior))
                WinMenuRefrescar = oIrA.AddMenuItem("TextRefrescar", New EventHandler(AddressOf Me.MenuRefrescar))
                WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
                WinMenuAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
                WinMenuAnterior.PictureVisible = True
                WinMenuSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
                WinMenuSiguiente.PictureVisible = True
                WinMenuRefrescar.PictureVisible = True

                ' Se hace el menu IR A... (expediente, cliente, solicitante, ... )
                m_WinXPcontextMenu.AddContextMenu(oIrA)
            End If
        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region

#Region " Cambio de idioma / modo "

    ''' <summary>
    '''   Metodo para cambiar el modo de display
    ''' </summary>
    ''' <param name="iMode">Nuevo modo de display</param>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        ' Only the base class changes the mode; on an unexpected failure the requested mode is
        ' passed to the remote log together with the exception.
        Try
            MyBase.ChangeDisplayMode(iMode)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc, iMode)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    '' <summary>
    ''   Metodo para asignar las cadenas del formulario
    ''   según el lenguaje.
    '' </summary>
    '' <remarks>
    '' </remarks>
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        ' The title and the controls receive resource keys rather than literal text, and the
        ' visible strings come from the resource pool of the current language.
        Me.ResourceKeyForText = "TextDocConceptosEconomicos"
        ButtonAceptar.ResourceKeyForText = "TextAceptar"
        buttonCancelar.ResourceKeyForText = "TextCancelar"
        GroupInformacion.ResourceKeyForText = "TextConceptosEconomicosInformacionEconomica"

        labelHonorariosFinales.ResourceKeyForText = "TextHonorariosFinales"
        labelHonorariosReales.ResourceKeyForText = "TextHonorariosReales"
        groupConceptosEconomicos.ResourceKeyForText = "TextEfectos"
        labelMinutas.ResourceKeyForText = "TextMinutas"
        labelAsemas.ResourceKeyForText = "TextAsemas"
        labelRepartoAportaciones.ResourceKeyForText = "TextPorcentajeAportaciones"
        labelConfirmacion.ResourceKeyForText = "TextInformacionEconomicaConfirmada"
        pictureConfirmacion.ResourceKeyForImage = "imgdatoseconomicosconfirmados"
        ' The finish button reads TextContinuar when TORNERA is set and TextFinalizar otherwise;
        ' in both cases its click runs the same finalizing method of the code object.
        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
            buttonFinalizar.ResourceKeyForText = "TextFinalizar"
        Else
            buttonFinalizar.ResourceKeyForText = "TextContinuar"
        End If
        pictureColegiados.ResourceKeyForImage = "imgPequeArquitecto"
        pictureEncargantes.ResourceKeyForImage = "imgPequeEncargante"
        checkBoxRecalculo.ResourceKeyForText = "TextRecalculo"
        labelCuotas.ResourceKeyForText = "TextCuotas"
        labelMinutas.ResourceKeyForText = "TextMinutas"
        labelMinutasCalculo.ResourceKeyForText = "TextMinutas"
        labelinfominutas.ResourceKeyForText = "TextExplicacionMinutas"
        WinLinkLabelEliminarLinea.ResourceKeyForText = "TextEliminarMinuta"
        labelPrecioFinal.ResourceKeyForText = "TextPrecioFinal"

    End Sub

    ''' <summary>
    '''   Metodo para cambiar el lenguaje
    ''' </summary>
    ''' <param name="oMultiLanguage">Nuevo lenguaje</param>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        ' The base class is updated first, then the code object receives the same pool for the
        ' texts it manages itself.
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            m_oFormCode.ChangeLanguage(oMultiLanguage)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region

#Region " Code events "

    Private Sub m_oFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormCode.FormShow
        Try
            ' Relays the code object's FormShow event to this form's OnFormShow, passing along the
            ' form to show and the bTieneHijos flag.
            Me.OnFormShow(frm, bTieneHijos)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub


    Private Sub FormConceptosEconomicos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' The data load happens in the code object; m_bLoaded is set on the next line only, so
            ' any exception here leaves it False.
            Me.m_oFormCode.FormConceptosEconomicos_Load()
            Me.m_bLoaded = True

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub MenuEliminarMinuta(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' The same action as the WinLinkLabelEliminarLinea link further down; both call
            ' MenuEliminarMinuta on the code object with no arguments.
            Me.m_oFormCode.MenuEliminarMinuta()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub MenuEditarResena(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.MenuEditarResena()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub EditarConceptosEconomicosInfoColegiados(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Passes sender and e through, so the code object receives the menu item that raised
            ' the click.
            Me.m_oFormCode.EditarConceptosEconomicosInfoColegiados(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub PorcentajesColegiadosEquitativos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.PorcentajesColegiadosEquitativos(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub PorcentajesEncargantesEquitativos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Forwards sender and e to the encargantes counterpart of
            ' PorcentajesColegiadosEquitativos.
            Me.m_oFormCode.PorcentajesEncargantesEquitativos(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub ConceptosEconomicosInfoConfirmar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.ConceptosEconomicosInfoConfirmar(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub MenuConfirmarRevAdm(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Private handler; its code object method ConfirmarRevAdm takes no arguments.
            Me.m_oFormCode.ConfirmarRevAdm()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub ConceptosEconomicosPrevisualizar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.ConceptosEconomicosPrevisualizar(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub ConceptosEconomicosGenerar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Generation calls ConceptosEconomicosGenerar without sender or event args, unlike the
            ' preview handler above.
            Me.m_oFormCode.ConceptosEconomicosGenerar()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Also reached from RefrescarPantalla, which calls it only while GroupInformacion is
            ' in edit mode.
            Me.m_oFormCode.MenuRefrescar(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub Menuanterior(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' The form handler is spelled Menuanterior; the code object method it calls is
            ' MenuAnterior.
            Me.m_oFormCode.MenuAnterior(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub MenuSiguiente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.MenuSiguiente(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Overridable Sub MuestraBaremacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' Overridable: a subclass override replaces this call to MuestraDatosTecnicos for the
            ' Datos Tecnicos item.
            Me.m_oFormCode.MuestraDatosTecnicos()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Overridable Sub MuestraVisado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Wired only when TORNERA is off, because the Visado item exists only then.
            Me.m_oFormCode.MenuVisar()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub MenuIraExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.MenuIrAExpediente()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Overridable Sub MenuIraDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Wired to the document item whichever text key the title id chose for it.
            Me.m_oFormCode.MenuIrADocumento()
        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub MenuAvisosColegiado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.MenuAvisosColegiado(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub MenuAvisosEncargante(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oFormCode.MenuAvisosEncargante(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub ImprimirAcepta(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' True selects the print path; VerAcepta below calls the same method with False.
            Me.m_oFormCode.ImprimirAcepta(True)
        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub
    Private Sub VerAcepta(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormCode.ImprimirAcepta(False)
        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub
    Private Sub InsertarAceptadoNavision(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Try
                ' Registering path: passes 1 to InsertarAceptadoNavision.
                Me.m_oFormCode.InsertarAceptadoNavision(1) '0 Aceptado Familiar 1 Aceptado (Para Presencial solo hay 1)
            Catch oExc As Generic.Log.LogSavedException

                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

            Catch exc As Exception

                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

            End Try
        Finally

        End Try
    End Sub

    Private Sub DeshacerAceptadoNavision(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Try
                ' Undo path: passes 0 to the same InsertarAceptadoNavision used for registering.
                Me.m_oFormCode.InsertarAceptadoNavision(0) '0 Aceptado Familiar 1 Aceptado (Para Presencial solo hay 1)
            Catch oExc As Generic.Log.LogSavedException

                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

            Catch exc As Exception

                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

            End Try
        Finally

        End Try
    End Sub

    Private Sub AceptarRetirar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Try
                ' The wait cursor is set inside the inner Try, and the outer Finally puts the
                ' default cursor back, so the cursor returns to normal even after the inner
                ' catches have shown an error.
                Me.Cursor = Cursors.WaitCursor
                Me.m_oFormCode.AceptarRetirar()
            Catch oExc As Generic.Log.LogSavedException

                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

            Catch exc As Exception

                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub Retirar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Try
                Me.Cursor = Cursors.WaitCursor
                ' Same cursor handling as AceptarRetirar, around the code object's Retirar.
                Me.m_oFormCode.Retirar()
            Catch oExc As Generic.Log.LogSavedException

                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

            Catch exc As Exception

                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Cancelling is left entirely to the code object; this handler does not close the form
            ' itself.
            Me.m_oFormCode.buttonCancelar_Click()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridColegiadosInfo_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridColegiadosInfo.CurrentCellControlLostFocus
        Try
            ' Fires when the editing control of the current cell loses focus; the code object is
            ' called without sender or event args.
            Me.m_oFormCode.GridColegiadosInfo_CurrentCellControlLostFocus()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridEncargantesInfo_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles gridEncargantesInfo.CurrentCellControlLostFocus
        Try
            Me.m_oFormCode.GridEncargantesInfo_CurrentCellControlLostFocus()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub


    Private Sub GridConceptos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridConceptos.DoubleClick
        Try
            ' Double clicks on either concepts grid pass sender and e to the matching code object
            ' method.
            Me.m_oFormCode.GridConceptos_DoubleClick(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridConceptosMinutas_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridConceptosMinutas.DoubleClick
        Try
            Me.m_oFormCode.GridConceptosMinutas_DoubleClick(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub textboxHonorariosReales_TextIsNotNumberException(ByVal sMessage As String) Handles textBoxHonorariosReales.TextIsNotNumberException
        Try
            ' Raised by textBoxHonorariosReales when its text is not a number; the code object
            ' receives the text box and the message.
            Me.m_oFormCode.TextIsNotNumberException(Me.textBoxHonorariosReales, sMessage)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub


    Private Sub GridConceptos_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridConceptos.PrepareViewStyleInfo
        Try
            ' PrepareViewStyleInfo is raised for each cell as the grid draws it, so the code
            ' object's styling and this try/catch run again on every repaint.
            Me.m_oFormCode.GridConceptosPrepareViewStyleInfo(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridConceptosMinutas_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridConceptosMinutas.PrepareViewStyleInfo
        Try
            Me.m_oFormCode.GridConceptosMinutasPrepareViewStyleInfo(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAceptar.Click
        Try
            ' BusinessException is caught first and shown with its MessageForUser text, with no
            ' remote logging. Visual Basic tests Catch clauses in order, so this clause has to
            ' stay above the general Exception clause.
            Me.m_oFormCode.buttonAceptar_Click()

        Catch oExc As Generic.ServiceComponents.BusinessException
            Gui.Forms.WinMsgForm.ShowError(oExc.MessageForUser)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub gridMinutasInfo_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles gridMinutasInfo.RowInserting
        Try

            ' RowInserting and RowsDeleting are raised before the grid changes its rows and
            ' RowsDeleted after, and each passes its event args to the code object.
            Me.m_oFormCode.GridMinutasInfo_RowInserting(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridColegiadosInfo_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridColegiadosInfo.CurrentCellChanged
        Try
            Me.m_oFormCode.GridColegiadosInfo_CurrentCellChanged()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try

    End Sub


    Private Sub GridMinutasInfo_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles gridMinutasInfo.CurrentCellControlLostFocus
        Try
            Me.m_oFormCode.GridMinutasInfo_CurrentCellControlLostFocus()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub
    Private Sub gridMinutasInfo_RowsDeleting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles gridMinutasInfo.RowsDeleting
        Try
            ' The GridRowRangeEventArgs carry the range of rows about to be removed.
            Me.m_oFormCode.GridMinutasInfo_RowsDeleting(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub
    Private Sub gridMinutasInfo_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridMinutasInfo.CurrentCellChanged
        Try
            Me.m_oFormCode.GridMinutasInfo_CurrentCellChanged()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub
    Private Sub gridMinutasInfo_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles gridMinutasInfo.RowsDeleted
        Try
            ' After-delete counterpart of RowsDeleting, with the same kind of row-range args.
            Me.m_oFormCode.GridMinutasInfo_RowsDeleted(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub buttonFinalizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonFinalizar.Click
        Try
            ' Finishing, or continuing under TORNERA, runs FormDatosEconomicosBaremacion_Finalizar
            ' on the code object.
            Me.m_oFormCode.FormDatosEconomicosBaremacion_Finalizar()

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub dataGridColegiados_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridColegiadosInfo.CellClick
        Try
            ' Handles cell clicks on GridColegiadosInfo, despite the dataGridColegiados name.
            Me.m_oFormCode.dataGridColegiados_CellClick(sender, e)

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region

#Region "Activated"

    Private Sub FormDatosEconomicos_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Unlike the other handlers, no dialog is ever shown here: any exception other than
        ' LogSavedException is only sent to the remote log, so activating the form never brings up
        ' an error dialog.
        Try
            ' The ids come from the code object through the properties, so listeners receive
            ' whatever Init or later property sets stored there.
            RaiseEvent FormFocoDatosEconomicosAExplorador(Me.IdExpediente, Me.IdDocumento, Me.Name)
        Catch oExc As Generic.Log.LogSavedException
            ' Si hay una parada forzada de codigo
            ' No se ejecutara la grabacion
        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

        End Try
    End Sub
#End Region

#Region "Refresh"
    ''' <summary>
    '''   Reemplazamos el metodo de refresco para que refresque solo los elementos visibles
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            ' Refreshes only while GroupInformacion is in Edit display mode; in any other mode the
            ' call does nothing beyond resetting the cursor in Finally.
            If Me.GroupInformacion.DisplayMode = Gui.DisplayModes.Edit Then
                Me.Cursor = Cursors.WaitCursor
                ' Goes through the form's own MenuRefrescar, which has its own try/catch, so
                ' errors from the code object are reported there rather than by the catches below.
                Me.MenuRefrescar(sender, e)
            End If

        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "Eliminar Minuta"
    Private Sub WinLinkLabelEliminarLinea_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelEliminarLinea.LinkClicked
        Try
            ' The link runs the same MenuEliminarMinuta as the context menu item.
            Me.m_oFormCode.MenuEliminarMinuta()
        Catch oExc As Generic.Log.LogSavedException

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oExc.Message)

        Catch exc As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridMinutas_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles gridMinutasInfo.CurrentCellKeyPress

        ' Keeps a single comma as decimal separator in the column at index 3 of gridMinutasInfo:
        ' '.' and ',' both insert a comma at the caret when none is present and are dropped
        ' otherwise. Because sender is Object, every member access below is late bound and
        ' resolved at run time, and any exception is swallowed without logging or a dialog.
        Try

            ' Only the column at index 3 is handled; keys in other columns keep the grid's normal
            ' behavior.
            If sender.CurrentCell.colindex = 3 Then
                If e.KeyChar = CType(".", Char) Then
                    ' al hacer un punto aqui se hara una coma y ademas si hay alguna dentro de la cantidad no permitimos mas comas
                    If sender.CurrentCell.Renderer.textbox.text.indexof(",") = -1 Then
                        ' Handled set to True stops the grid from inserting the typed character,
                        ' because the comma is inserted by hand on the next line.
                        e.Handled = True
                        ' Splits the text at the caret and puts a comma between the two parts:
                        ' '125' with the caret at 1 becomes '1,25'. Selected text is not replaced,
                        ' since only SelectionStart is used.
                        sender.CurrentCell.Renderer.ControlText = sender.CurrentCell.Renderer.textbox.text.Substring(0, sender.CurrentCell.Renderer.textbox.selectionstart) & "," & sender.CurrentCell.Renderer.textbox.text.Substring(sender.CurrentCell.Renderer.textbox.selectionstart)
                        ' Places the caret just after the only comma: for '1,25' IndexOf returns
                        ' 1, so SelectionStart becomes 2, and a zero selection length leaves
                        ' nothing selected.
                        sender.CurrentCell.Renderer.textbox.selectionstart = sender.CurrentCell.Renderer.textbox.Text.IndexOf(",") + 1
                        sender.CurrentCell.Renderer.textbox.selectionlength = 0
                    Else
                        ' A comma is already there, so the key is dropped and the text stays
                        ' unchanged; a second separator can never be typed this way.
                        e.Handled = True
                    End If
                End If

                ' The comma key gets the same treatment as the period, so either key yields at
                ' most one comma in the cell.
                If e.KeyChar = CType(",", Char) Then
                    ' al hacer una coma aqui, no permitimos si hay alguna dentro de la cantidad o mas de una
                    If sender.CurrentCell.Renderer.textbox.text.indexof(",") = -1 Then
                        e.Handled = True
                        sender.CurrentCell.Renderer.ControlText = sender.CurrentCell.Renderer.textbox.text.Substring(0, sender.CurrentCell.Renderer.textbox.selectionstart) & "," & sender.CurrentCell.Renderer.textbox.text.Substring(sender.CurrentCell.Renderer.textbox.selectionstart)
                        sender.CurrentCell.Renderer.textbox.selectionstart = sender.CurrentCell.Renderer.textbox.Text.IndexOf(",") + 1
                        sender.CurrentCell.Renderer.textbox.selectionlength = 0
                    Else
                        e.Handled = True
                    End If
                End If
            End If

        Catch oExc As Generic.Log.LogSavedException
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same decimal comma rule as GridMinutas_CurrentCellKeyPress, applied to the column at index 7
    ''' of GridColegiadosInfo, with late-bound access on sender and every exception swallowed
    ''' silently.
    ''' </summary>
    Private Sub Gridcols_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GridColegiadosInfo.CurrentCellKeyPress
        Try
            ' Only the column at index 7 is handled; other columns of GridColegiadosInfo keep
            ' normal key handling.
            If sender.CurrentCell.colindex = 7 Then
                If e.KeyChar = CType(".", Char) Then
                    ' al hacer un punto aqui se hara una coma y ademas si hay alguna dentro de la cantidad no permitimos mas comas
                    If sender.CurrentCell.Renderer.textbox.text.indexof(",") = -1 Then
                        e.Handled = True
                        ' Inserts the comma at the caret: '40' with the caret at 2 becomes '40,'
                        ' and the caret then moves to index 3, after the comma.
                        sender.CurrentCell.Renderer.ControlText = sender.CurrentCell.Renderer.textbox.text.Substring(0, sender.CurrentCell.Renderer.textbox.selectionstart) & "," & sender.CurrentCell.Renderer.textbox.text.Substring(sender.CurrentCell.Renderer.textbox.selectionstart)
                        sender.CurrentCell.Renderer.textbox.selectionstart = sender.CurrentCell.Renderer.textbox.Text.IndexOf(",") + 1
                        sender.CurrentCell.Renderer.textbox.selectionlength = 0
                    Else
                        e.Handled = True
                    End If
                End If

                If e.KeyChar = CType(",", Char) Then
                    ' al hacer una coma aqui, no permitimos si hay alguna dentro de la cantidad o mas de una
                    If sender.CurrentCell.Renderer.textbox.text.indexof(",") = -1 Then
                        e.Handled = True
                        sender.CurrentCell.Renderer.ControlText = sender.CurrentCell.Renderer.textbox.text.Substring(0, sender.CurrentCell.Renderer.textbox.selectionstart) & "," & sender.CurrentCell.Renderer.textbox.text.Substring(sender.CurrentCell.Renderer.textbox.selectionstart)
                        sender.CurrentCell.Renderer.textbox.selectionstart = sender.CurrentCell.Renderer.textbox.Text.IndexOf(",") + 1
                        sender.CurrentCell.Renderer.textbox.selectionlength = 0
                    Else
                        ' An existing comma blocks the key, so the cell keeps exactly one
                        ' separator.
                        e.Handled = True
                    End If
                End If
            End If
        Catch oExc As Generic.Log.LogSavedException
        Catch exc As Exception
        End Try
    End Sub

#End Region

End Class
