' Drives a form for adding professionals to one document of an expediente. An existing person or
' organism can be looked up, loaded into the form's controls and saved again, or a new one can be
' typed in and saved. The constructor stores the form and the expediente and document ids. Load
' and ChangeLanguage set defaults and bind the lookup combos, which are cached in m_dSetTipos. A
' selection from the simple or advanced search comes in through DataSelected, which fills
' m_dSetDatosProfesional and copies it into the controls; Aceptar validates, saves through
' ActualizarProfesional and clears the form for the next entry. The shared m_bEsNuevoProfesional
' flag decides the organism type filter, whether the NIF duplicate check runs and how the server
' saves, so every path that clears or loads the form must leave it set correctly.
Imports System.IO
Imports System.Net
Imports System.ComponentModel
Imports System.Configuration
Imports Syncfusion.Windows.Forms
Imports Gui
Imports Gui.Globalization
Imports Gui.Forms
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.Log.Client
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.FWIntegrado.Utilities
Imports SolteVan.EvlaRex.Seguridad

Imports Gui.Plugs
''' <summary>
''' Not a form itself: every member works on the Formfichaprofesional passed to the constructor and
''' reaches its controls directly. The Friend methods named after control events are the entry
''' points for that form.
''' </summary>
Public Class FormFichaProfesionalCode

    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    ''' <summary>
    ''' Set by EstablecerTituloSolapa to the localized caption followed by the expediente code, and
    ''' copied into the form's Text.
    ''' </summary>
    Public TituloSolapa As String
    ''' <summary>
    ''' Compared with ResourcesPool.ActualLanguage in ChangeLanguage so that combos and texts are
    ''' rebuilt only when the language really changes.
    ''' </summary>
    Private m_iCurrentLanguage As Integer
    ''' <summary>
    ''' False until the first ChangeLanguage call, which forces the first full combo and title load
    ''' even if the language has not changed.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean

    ''' <summary>
    ''' Counts successful saves in this form. It only goes up, and it is only compared with zero
    ''' when closing.
    ''' </summary>
    Private m_iProfesionalesIntroducidos As Byte


    ''' <summary>
    ''' A new manager is created for each advanced search. Because the field is WithEvents,
    ''' assigning a new instance moves the FormShow and DataSelected handlers below onto it.
    ''' </summary>
    Friend WithEvents oGestorBusquedaAvanzada As GestorBusquedaAvanzada

    ''' <summary>
    ''' The form whose controls every method reads and writes. It is set once in the constructor and
    ''' never replaced.
    ''' </summary>
    Private m_frmfichaprofesional As Formfichaprofesional

    ' Propiedades de la Entidad Domicilio
    Private m_iIdProfesional As Integer
    ''' <summary>
    ''' Id of the loaded address, or 0 when the loaded record has none. GuardarNuevoProfesional
    ''' writes it as the first column of the address row, and the phone and mail ids below are used
    ''' the same way.
    ''' </summary>
    Private m_iIdDomicilio As Integer
    Private m_iIdTelefono As Integer
    Private m_iIdMail As Integer
    ''' <summary>
    ''' Organism type of the selected row. The value -1 marks a person and any other value an
    ''' organism when CargarDatosEncarganteEnControles picks which panel to fill.
    ''' </summary>
    Private m_iTipoOrganismo As Integer

    ''' <summary>
    ''' Expediente and document this form adds professionals to. Both go to GetProfesional when
    ''' loading and to ActualizarProfesional when saving.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    ''' <summary>
    ''' Result of GetProfesional for the selected professional. The code reads its DatosBasicos,
    ''' DatosPorcentaje, DatosDireccion, DatosTelefono, DatosEmail, EntidadesDelegadas and
    ''' EntidadPadre tables, always from the first row. It stays Nothing until something is
    ''' selected, and DataSelected disposes the old one before replacing it.
    ''' </summary>
    Private m_dSetDatosProfesional As DataSet
    ''' <summary>
    ''' Cache of lookup tables keyed by table name. Geographic tables are filled only when missing.
    ''' TIPOS_Organismos is dropped and refilled on every CargaComboTipos call, and CargarCombos
    ''' replaces the whole DataSet.
    ''' </summary>
    Private m_dSetTipos As DataSet

    Private m_sCodigoExpediente As String


    ''' <summary>
    ''' True after construction, after a clear and after each save; False only while a professional
    ''' picked from a search is shown. It selects the filtered or full organism type list, enables
    ''' the duplicate NIF check, and is passed to ActualizarProfesional.
    ''' </summary>
    Private m_bEsNuevoProfesional As Boolean

    ''' <summary>
    ''' Colegiado whose photo should be shown. The photo thread reads it when it starts, and
    ''' MostrarFotoColegiado compares it again before showing the image. LimpiarForm sets it to -1.
    ''' </summary>
    Private m_iIdColegiado As Integer

    ''' <summary>
    ''' Results window opened by a simple search with several matches or by the advanced search. Its
    ''' DataSelected event is routed to the same handler as the advanced search, and
    ''' CerrarFormularioDeResultadosDeBusqueda closes it and sets the field to Nothing.
    ''' </summary>
    Private WithEvents m_frmResultadosBusqueda As FormResultados

    'Keys diccionario de strings multiidioma
    Private Const KEY_IMG_NO_DISPONIBLE As String = "imgFotoNoDisponiblePequena"
    ''' <summary>
    ''' Resource keys for the validation error shown by bCompruebaTelefonoYMail: phone only, mail
    ''' only, or both wrong.
    ''' </summary>
    Private Const KEY_ERROR_EXPR_TFNO As String = "TextErrorExprTfno"
    Private Const KEY_ERROR_EXPR_EMAIL As String = "TextErrorExprMail"
    Private Const KEY_ERROR_EXPR_AMBOS As String = "TextErrorExprTfnoMail"

    'Id's tipos datos de contacto
    Private Const ID_TIPO_TELEFONO_PARTICULAR_FIJO As Integer = 1 'Telefono particular fijo
    ''' <summary>
    ''' This id and the phone type id above are only used as the default selections in
    ''' SeleccionarValoresPorDefectoEnCombos.
    ''' </summary>
    Private Const ID_TIPO_MAIL_VISADOS_TORTAFEN As Integer = 3 ' Mail del sistema de visados del tortafen

#Region "Constructor para cuando se carga el formulario desde el formulario de subsanación"
    ''' <summary>
    ''' Only stores the ids and runs CommonInit. No combo is bound and no data is loaded here; the
    ''' first ChangeLanguage call does that, because m_bLenguajeCargado is still False.
    ''' </summary>
    Friend Sub New(ByVal frmfichaprofesional As Formfichaprofesional, _
                    ByVal iIdExpediente As Integer, _
                    ByVal iIdDocumento As Integer, _
                    ByVal sCodigoExpediente As String)
        MyBase.New()

        ' The pattern repeated across the class: a LogSavedException passes through unchanged, so
        ' an error already logged is not logged again. Any other exception is logged remotely once
        ' and then replaced by a LogSavedException, so callers never see its original type.
        Try
            m_frmfichaprofesional = frmfichaprofesional
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_sCodigoExpediente = sCodigoExpediente
            'Idioma del formulario
            m_iCurrentLanguage = ResourcesPool.ActualLanguage

            CommonInit()

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty m_dSetTipos, so that CargaComboTipos and the geographic loaders can look up
    ''' tables by name before CargarCombos has run. It also starts the form in new-professional
    ''' mode.
    ''' </summary>
    Private Sub CommonInit()
        Try
            m_dSetTipos = New DataSet()
            m_bEsNuevoProfesional = True
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Eventos asociados a los controles"
    ''' <summary>
    ''' Sets control defaults before combo defaults. Combo selections only take effect once
    ''' ChangeLanguage has bound the combos, which is why ChangeLanguage applies
    ''' SeleccionarValoresPorDefectoEnCombos again.
    ''' </summary>
    Friend Sub Formfichaprofesional_Load()
        Try
            'Idioma del formulario
            m_iCurrentLanguage = ResourcesPool.ActualLanguage

            'Seleccionamos valores por defecto en todos los componentes
            SeleccionarValoresPorDefectoEnComponentes()

            'Carga del combo
            SeleccionarValoresPorDefectoEnCombos()

            ' DropDown style lets the user type in the province and municipality combos instead of
            ' only picking from the list.
            m_frmfichaprofesional.WinComboMunicipio.DropDownStyle = ComboBoxStyle.DropDown
            m_frmfichaprofesional.WinComboProvincia.DropDownStyle = ComboBoxStyle.DropDown

            m_frmfichaprofesional.PanelBusquedaSencillaProfesionales.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)

            ' En l'actualitat no s'utilitza, ja que els profesionals no admeten tipus telefons ni mails.
            m_frmfichaprofesional.WinComboTipoMail.ChangeDisplayMode(DisplayModes.View)
            ' These combos stay bound and keep their default selection while hidden, so
            ' GuardarNuevoProfesional still writes the default domicile type and mail type into
            ' the saved rows.
            m_frmfichaprofesional.WinComboTipoMail.Visible = False
            m_frmfichaprofesional.WinComboTipoDomicilio.ChangeDisplayMode(DisplayModes.View)
            m_frmfichaprofesional.WinComboTipoDomicilio.Visible = False
            m_frmfichaprofesional.WinLabelTipoDomicilio.Visible = False

            ' TORNERA hides the delegate NIF and makes the postal code editable.
            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frmfichaprofesional.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
                m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.Visible = False
                m_frmfichaprofesional.WinTextBoxCodPostal.CurrentEditionMode = EditionModes.NotMandatory
            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Builds a context menu group with one menu under the TextGeneral caption. Its single item
    ''' clears the form through MenuLimpiarForm, and the item is kept on the form as
    ''' WinMenuLimpiarForm.
    ''' </summary>
    Friend Sub InitWXPContextMenu()
        Try

            m_frmfichaprofesional.WXPcontextMenuGroup = New Gui.Forms.WinXPContextMenuGroup
            Dim CntxMenuGlobal As New Gui.Forms.WinXPContextMenu


            CntxMenuGlobal.ResourceKeyForText = "TextGeneral"
            m_frmfichaprofesional.WinMenuLimpiarForm = CntxMenuGlobal.AddMenuItem("TextLimpiarFormulario", AddressOf Me.MenuLimpiarForm)
            m_frmfichaprofesional.WXPcontextMenuGroup.AddContextMenu(CntxMenuGlobal)


        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The flag is set before LimpiarForm so that its CargaComboTipos call loads the filtered
    ''' organism list used for new entries.
    ''' </summary>
    Friend Sub MenuLimpiarForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_bEsNuevoProfesional = True

            LimpiarForm()

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Menu entry for the expediente list. The search itself is done in
    ''' VerExpedientesEncarganteMunicipio.
    ''' </summary>
    Friend Sub MenuVerExpedientesEncarganteMunicipio(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            VerExpedientesEncarganteMunicipio()
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for the first page of 25 rows of professionals matching the filter built
    ''' from the loaded record. No match shows a message. Exactly one row goes straight to the
    ''' form's LevantarElementosSeleccionados without a grid. More rows open a paged FormResultados
    ''' in a tab through OnFormShow.
    ''' </summary>
    Private Sub VerExpedientesEncarganteMunicipio()
        Dim iIndiceColumnaOrden As Integer = -1
        Dim iNumRegs As Integer
        Dim dsFiltroPredefinido As ComponentesDeServidor.FiltrosPredefinidosServidor
        Dim iOrdering As Utilities.DataOrdering
        Dim arrElementosSeleccionados As ArrayList
        Dim dtTable As DataTable
        Dim Sfiltro As String

        Try
            dsFiltroPredefinido = New ComponentesDeServidor.FiltrosPredefinidosServidor()

            Sfiltro = DameFiltroConsulta()

            'el 1 es para numeros de paginas a mostrar en el grid
            dtTable = dsFiltroPredefinido.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iNumRegs, ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Profesionales, Sfiltro, 25, 1, ResourcesPool.ActualLanguage, iIndiceColumnaOrden, iOrdering, 0, True, True)
            ' The branch depends on iNumRegs after the call: 0 shows the no-expedientes message, 1
            ' skips the grid, anything larger builds the results form.
            If iNumRegs > 0 Then

                If iNumRegs = 1 Then
                    arrElementosSeleccionados = New ArrayList(1)
                    ' A one-element ArrayList has the same shape the results form's DataSelected
                    ' event delivers, so both paths end in the same LevantarElementosSeleccionados
                    ' call.
                    arrElementosSeleccionados.Add(dtTable.Rows(0))
                    m_frmfichaprofesional.LevantarElementosSeleccionados(ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Profesionales, arrElementosSeleccionados)
                Else
                    Dim FrmResults As New FormResultados()

                    ' The ordering column and direction are copied onto the grid, so later pages
                    ' fetched by the paging handlers keep the order of the first page.
                    FrmResults.oWinPaginationDataGrid.OrderingColumn = iIndiceColumnaOrden
                    FrmResults.oWinPaginationDataGrid.OrderingDirection = iOrdering

                    FrmResults.Consulta = Sfiltro


                    ' Select and search are hidden, so the grid is only for browsing, though
                    ' DataSelected is still wired to the form for a row picked there.
                    FrmResults.buttonSelect.Visible = False
                    FrmResults.buttonSearch.Visible = False

                    FrmResults.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Profesionales

                    FrmResults.TabbedForm = True            'Se está en condiciones de crear pestañas

                    FrmResults.MultipleSelection = False

                    ' The total count, not the 25 rows bound, tells the pagination grid how many
                    ' pages exist. For example, 60 matches give three pages of 25.
                    FrmResults.oWinPaginationDataGrid.RegisterCount = iNumRegs

                    FrmResults.BasicColumns = FrmResults.DameColumnasBasicas(dtTable, ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Profesionales)
                    AddHandler FrmResults.DataSelected, AddressOf m_frmfichaprofesional.LevantarElementosSeleccionados

                    ' Paging, printing and column ordering are handled by shared Utilidades
                    ' handlers, which read the query from Consulta set above.
                    AddHandler FrmResults.PreviousPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler FrmResults.NextPage, AddressOf Utilidades.frmResultados_PaginarResultados
                    AddHandler FrmResults.BeforePrintPreview, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler FrmResults.BeforePrint, AddressOf Utilidades.frmResultados_BeforePrint
                    AddHandler FrmResults.OrderByColumn, AddressOf Utilidades.frmResultados_OrderByColumn

                    ' Binding comes first, so the grid columns exist before the hide call below
                    ' addresses them by index.
                    FrmResults.Bind(dtTable)
                    'Ocultamos la columnas con el id y el tipo de encargante
                    FrmResults.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)

                    FrmResults.ResourceKeyForText = "TextBusquedaExp"
                    FrmResults.ShowBasicColumnsOnly()

                    ' TabbedForm was set to True above, and True is passed here as the second
                    ' argument, so the form shows the results as a tab.
                    m_frmfichaprofesional.OnFormShow(FrmResults, True)

                    'ponemos un numero de filas mejor para la paginacion, ahora es una constante
                    FrmResults.RowsPerPage = 25
                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExistenExpDeOrganismo"))
            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only the local reference is dropped; nothing here disposes the filter object.
            If Not dsFiltroPredefinido Is Nothing Then
                dsFiltroPredefinido = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a WHERE fragment from the loaded record: the municipality of the first Direcciones
    ''' row and the entity id of the first DatosBasicos row. Numbers pass through the DBCache
    ''' QueryLiteral.FromNumber helper before being put into the text. For municipality 17 and
    ''' entity 42 the result reads "( Datos_Domicilios.id_Municipio= 17 )AND (
    ''' Documentos_Encargantes.id_Encargante= 42 )".
    ''' </summary>
    Private Function DameFiltroConsulta() As String
        Dim iIdEncargante As Integer
        Dim iIdMunicipio As Integer

        Dim sFiltro As String

        Try
            ' Primero miramos si tiene encargante, municipio asignado
            Dim bEncargante As Boolean

            bEncargante = False

            ' Both tables must exist and have rows. Otherwise sFiltro is never assigned and the
            ' function returns Nothing.
            If Not m_dSetDatosProfesional.Tables("Direcciones") Is Nothing AndAlso m_dSetDatosProfesional.Tables("Direcciones").Rows.Count > 0 Then
                If Not m_dSetDatosProfesional.Tables("DatosBasicos") Is Nothing AndAlso m_dSetDatosProfesional.Tables("DatosBasicos").Rows.Count > 0 Then
                    bEncargante = True
                End If
            End If

            'Hay encargante
            If bEncargante Then
                iIdMunicipio = CInt(m_dSetDatosProfesional.Tables("Direcciones").Rows(0).Item("id_municipio"))

                sFiltro = "( Datos_Domicilios.id_Municipio= "
                sFiltro = sFiltro & Database.Item("DBCache").QueryLiteral.FromNumber(iIdMunicipio)
                sFiltro = sFiltro & " )"

                iIdEncargante = CInt(m_dSetDatosProfesional.Tables("DatosBasicos").Rows(0).Item("id_entidad"))

                sFiltro = sFiltro & "AND ( Documentos_Encargantes.id_Encargante= "
                sFiltro = sFiltro & Database.Item("DBCache").QueryLiteral.FromNumber(iIdEncargante)
                sFiltro = sFiltro & " )"
            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return sFiltro


    End Function

#End Region

#Region "Propiedades y métodos auxiliares"

    ' Borra campos y deshabilita controles para que sea obligatoria su selección o introducción

    Private Sub LimpiarForm()
        ' Clears the text fields first, then returns every group to edit mode, reloads the
        ' organism types according to m_bEsNuevoProfesional, applies defaults, and shows the
        ' no-photo placeholder. It always ends with m_bEsNuevoProfesional = True, so a caller
        ' showing an existing record must set the flag back to False after calling it.
        Try
            With m_frmfichaprofesional

                ' Titulaciones
                .ucDatosPersona.WinCheckBoxArquitecto.Checked = False
                .ucDatosPersona.WinCheckBoxEmpleado.Checked = False

                ' Datos Personales
                .ucDatosPersona.WinDateTimePickerNacimiento.Value = Now
                ' Checked = False is what marks "no birth date". GuardarNuevoProfesional only
                ' writes the date when the picker is checked, so the Now value is never saved by
                ' itself.
                .ucDatosPersona.WinDateTimePickerNacimiento.Checked = False
                .ucDatosPersona.WinRadioButtonHombre.Checked = False
                .ucDatosPersona.WinRadioButtonMujer.Checked = False
                .ucDatosPersona.WinTextBoxNIF.Text = ""
                .ucDatosPersona.WinTextBoxNombre.Text = ""
                .ucDatosPersona.WinTextBoxObservaciones.Text = ""
                .ucDatosPersona.WinTextBoxPApellido.Text = ""
                .ucDatosPersona.WinTextBoxSApellido.Text = ""

                ' Datos Sociedad
                .ucDatosOrganismo.WinTextBoxNIF.Text = ""
                .ucDatosOrganismo.WinTextBoxNombre.Text = ""
                .ucDatosOrganismo.WinTextBoxObservaciones.Text = ""


                ' Dirección
                .WinTextBoxCalle.Text = ""
                .WinTextBoxCodPostal.Text = ""
                .WinTextBoxMail.Text = ""
                .WinTextBoxNumero.Text = ""
                .WinTextBoxPiso.Text = ""
                .WinTextBoxPorcentaje.Text = ""
                .WinTextBoxTelefono.Text = ""
            End With

            ' Undoes the View mode set when an architect or architecture firm was loaded, and
            ' enables Aceptar again. DataSelected may disable Aceptar afterwards.
            CambiarAModoEdicion()
            CargaComboTipos()
            SeleccionarValoresPorDefectoEnComponentes()
            SeleccionarValoresPorDefectoEnCombos()
            m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.Items.Clear()

            m_frmfichaprofesional.ucDatosPersona.WinPictureBoxFotoCol.Image = ResourcesPool.GetBitmap(KEY_IMG_NO_DISPONIBLE)
            ' Setting -1 before starting the photo thread means any thread still loading a
            ' previous colegiado's photo has its result discarded by MostrarFotoColegiado. The
            ' thread started here asks for id -1, and on a WebException it shows the same
            ' placeholder.
            m_iIdColegiado = -1
            CargarFotoColegiado()

            m_bEsNuevoProfesional = True
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

#Region "Eventos asociados a los radios uc"

    ''' <summary>
    ''' The person and organism panels are mutually exclusive and follow the person radio. The
    ''' delegate NIF label and combo are hidden every time the organism panel is shown from here.
    ''' </summary>
    Friend Sub WinRadiosCheckedChanged()
        Try
            'Si es tipoelegido la persona, se carga el uc de usuario.
            m_frmfichaprofesional.ucDatosPersona.Visible = m_frmfichaprofesional.WinRadioPersona.Checked
            m_frmfichaprofesional.ucDatosOrganismo.Visible = Not m_frmfichaprofesional.WinRadioPersona.Checked

            If m_frmfichaprofesional.ucDatosOrganismo.Visible Then
                m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.Visible = False
                m_frmfichaprofesional.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Evento asociado al cambio en el estado del checkbox de Existencia de Porcentaje"
    'Si el checkbox porcentaje equitativo esta marcado dejamos al porcentaje sin valor 
    'y deshabilitamos la opcion de escribir en el
    Friend Sub WinCheckBoxPorcentajeCheckedChanged()
        Try
            If m_frmfichaprofesional.WinCheckBoxPorcentajeEquitativo.Checked = True Then
                m_frmfichaprofesional.WinTextBoxPorcentaje.Enabled = False
                ' With equitable share checked the percentage box is disabled and not required.
                ' ComprobarCamposObligatorios then skips both the empty-field and the 0 to 100
                ' checks, and the save falls back to 0 when the box does not parse.
                m_frmfichaprofesional.WinTextBoxPorcentaje.CurrentEditionMode = EditionModes.None
            Else
                m_frmfichaprofesional.WinTextBoxPorcentaje.Enabled = True
                m_frmfichaprofesional.WinTextBoxPorcentaje.CurrentEditionMode = EditionModes.NotMandatory
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Evento asociado al cambio del estado en la caja de texto de teléfono"
    ''' <summary>
    ''' The phone type combo becomes optional-editable as soon as a number is typed, and inactive
    ''' (None) when the box is empty. The mode is compared first, so it is only assigned when it
    ''' actually changes.
    ''' </summary>
    Friend Sub WinTextBoxTelefono_KeyUp()
        Try
            If m_frmfichaprofesional.WinTextBoxTelefono.Text = "" Then
                If m_frmfichaprofesional.WinComboTipoTelefono.CurrentEditionMode <> EditionModes.None Then
                    m_frmfichaprofesional.WinComboTipoTelefono.CurrentEditionMode = EditionModes.None
                End If
            Else
                If m_frmfichaprofesional.WinComboTipoTelefono.CurrentEditionMode <> EditionModes.NotMandatory Then
                    m_frmfichaprofesional.WinComboTipoTelefono.CurrentEditionMode = EditionModes.NotMandatory
                End If
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


#Region "Evento asociado al cambio del estado en la caja de texto de mail"
    ''' <summary>
    ''' Same rule as the phone box, applied to the mail type combo, which Load keeps hidden.
    ''' </summary>
    Friend Sub WinTextBoxMail_KeyUp()
        Try
            If m_frmfichaprofesional.WinTextBoxMail.Text = "" Then
                If m_frmfichaprofesional.WinComboTipoMail.CurrentEditionMode <> EditionModes.None Then
                    m_frmfichaprofesional.WinComboTipoMail.CurrentEditionMode = EditionModes.None
                End If
            Else
                If m_frmfichaprofesional.WinComboTipoMail.CurrentEditionMode <> EditionModes.NotMandatory Then
                    m_frmfichaprofesional.WinComboTipoMail.CurrentEditionMode = EditionModes.NotMandatory
                End If
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Evento asociado a Cancelar"
    ''' <summary>
    ''' In order: optional confirmation, the before-close delegate, the finalizing delegate, then
    ''' Close, Refresh and Dispose. Each delegate is set to Nothing right after its Invoke, so it
    ''' runs at most once. iResult is a Boolean despite its prefix, and False only when the
    ''' confirmation is answered No.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()
        Dim iResult As Boolean

        Try
            iResult = True

            ' Under TORNERA, closing without having saved any professional asks for
            ' confirmation first. Answering No leaves the form open.
            If ComponentesDeServidor.Constantes.TORNERA AndAlso (m_iProfesionalesIntroducidos = 0) Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageAniadirProfesionalAntesDeFinalizar"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    m_frmfichaprofesional.Refresh()
                    iResult = False
                End If
            End If

            m_frmfichaprofesional.Refresh()

            If iResult = True Then

                ' The wait cursor covers the time the two delegates take, and it is put back
                ' before the form is closed.
                m_frmfichaprofesional.Cursor = Cursors.WaitCursor


                If Not m_frmfichaprofesional.m_dlgBeforeCloseAction Is Nothing Then
                    m_frmfichaprofesional.m_dlgBeforeCloseAction.Invoke()
                    m_frmfichaprofesional.m_dlgBeforeCloseAction = Nothing
                End If

                m_frmfichaprofesional.Refresh()


                If Not m_frmfichaprofesional.m_dlgFinalizingAction Is Nothing Then
                    m_frmfichaprofesional.m_dlgFinalizingAction.Invoke()
                    m_frmfichaprofesional.m_dlgFinalizingAction = Nothing
                End If


                m_frmfichaprofesional.Cursor = Cursors.Default

                'Salimos del formulario
                m_frmfichaprofesional.Close()
                m_frmfichaprofesional.Refresh()
                m_frmfichaprofesional.Dispose()
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub CerrarForm()
        Try

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Evento asociado a Aceptar"

    ''' <summary>
    ''' Runs three checks and saves only if all pass. After a save that does not return -1, it
    ''' counts the save, relabels the Cancel button and clears the form so the next professional can
    ''' be entered.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()
        Dim iResult As Integer
        Dim oExpediente As Expediente

        Try
            ' AndAlso short-circuits left to right, so the server NIF lookup only runs when the
            ' required fields are complete, and the phone and mail check only runs when the NIF is
            ' not already registered.
            If ComprobarCamposObligatorios() = True AndAlso bCompruebaNuevoProfesionalExisteNif() = False AndAlso bCompruebaTelefonoYMail() Then

                iResult = GuardarNuevoProfesional()

                If iResult <> -1 Then

                    ' This counter only grows. WinButtonCancelar_Click reads it to warn when
                    ' nothing has been added before closing under TORNERA.
                    m_iProfesionalesIntroducidos = CType(m_iProfesionalesIntroducidos + 1, Byte)

                    ' Si estamos en el asistente para poder dar las más diversas opciones
                    'al encargado del estudio.
                    If Not m_frmfichaprofesional.m_dlgFinalizingAction Is Nothing Then
                        ' While a finalizing action is pending the button reads Continuar,
                        ' otherwise Finalizar, since Cancel is the way out once something has been
                        ' saved.
                        m_frmfichaprofesional.WinButtonCancelar.Text = ResourcesPool.GetString("TextContinuar")
                    Else
                        m_frmfichaprofesional.WinButtonCancelar.Text = ResourcesPool.GetString("TextFinalizar")
                    End If


                    ' The form is cleared after each save so another professional can be entered
                    ' in the same document without reopening it. The flag is set first, so that
                    ' LimpiarForm loads the types for a new professional.
                    m_bEsNuevoProfesional = True
                    LimpiarForm()
                    ' Focus moves to the Cancel button, now labelled Continuar or Finalizar.
                    m_frmfichaprofesional.WinButtonCancelar.Focus()

                End If

            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpediente = Nothing
        End Try


    End Sub
#End Region


#Region "Establece el titulo de la solapa"
    ''' <summary>
    ''' The caption is the localized TextAltaProfesional text with the expediente code appended
    ''' directly; any separator has to come from the resource text.
    ''' </summary>
    Friend Sub EstablecerTituloSolapa()
        Try
            TituloSolapa = Generic.Resources.ResourcesPool.GetString("TextAltaProfesional") & Me.m_sCodigoExpediente
            m_frmfichaprofesional.Text = TituloSolapa
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Evento DataSelected del Panel de búsqueda sencilla" 'Funcionalidad necesaria por la migracion a la consulta en servidor

    ''' <summary>
    ''' Only the first row of the collection is used. It must have id_entidad and TipoOrganismo
    ''' columns, and an empty collection fails here and is logged with the entity type and the
    ''' collection's ToString. The full record is then fetched for this expediente and document, the
    ''' form is cleared and refilled, and the results window is closed.
    ''' </summary>
    Private Sub DataSelected(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList)
        Dim dataRow0 As DataRow
        Dim oEntidadProfesional As ComponentesDeServidor.Entidades.Encargante
        Try
            dataRow0 = CType(DataRowsCollection(0), DataRow)
            m_iIdProfesional = CInt(dataRow0.Item("id_entidad"))
            m_iTipoOrganismo = CInt(dataRow0.Item("TipoOrganismo"))

            ' The previous record is disposed before the new one replaces it, so the controls are
            ' never filled from a mix of two records.
            If Not m_dSetDatosProfesional Is Nothing Then
                m_dSetDatosProfesional.Dispose()
                m_dSetDatosProfesional = Nothing
            End If

            oEntidadProfesional = New ComponentesDeServidor.Entidades.Encargante()
            m_dSetDatosProfesional = oEntidadProfesional.GetProfesional(m_iIdProfesional, m_iTipoOrganismo, Me.m_iIdExpediente, Me.m_iIdDocumento)

            ' The False is set before LimpiarForm so that CargaComboTipos loads the full list.
            ' LimpiarForm ends by setting m_bEsNuevoProfesional to True, so the False assignment
            ' below must come after it too. Without it, the save and the NIF check would treat
            ' the loaded professional as new.
            m_bEsNuevoProfesional = False
            LimpiarForm()

            m_bEsNuevoProfesional = False

            ' The data is loaded after LimpiarForm and after the flag is reset, so the cleared
            ' values and defaults do not overwrite the loaded ones.
            CargarDatosEncarganteEnControles()

            ' Closing the results window also clears the search text, but only when such a window
            ' exists; a single-result simple search leaves its text in place.
            CerrarFormularioDeResultadosDeBusqueda()

            ' La firma del profesional seleccionado ya aparece en el documento. 
            ' Por lo que no puede volver a darse de alta.
            If m_dSetDatosProfesional.Tables("DatosPorcentaje").Rows.Count > 0 Then
                Me.m_frmfichaprofesional.WinButtonAceptar.Enabled = False
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextProfesionalYaExisteParaDocumento"))
            Else
                Me.m_frmfichaprofesional.WinButtonAceptar.Enabled = True
            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            ' The log context is the numeric entity type and the collection's ToString, which is
            ' the ArrayList type name rather than its rows.
            Dim asInfo(1) As String
            asInfo(0) = CInt(iEntidad).ToString
            asInfo(1) = DataRowsCollection.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, asInfo)
            Throw New LogSavedException
        Finally
            oEntidadProfesional = Nothing
        End Try

    End Sub

#End Region

#Region "Evento MostrarBusquedaAvanzada del Panel de búsqueda sencilla"

    ''' <summary>
    ''' The simple search's results: a single one is taken as chosen; several are shown in the results
    ''' form, and the rows chosen there come back through m_frmResultadosBusqueda_DataSelected.
    ''' </summary>
    Friend Sub PanelBusquedaSencillaProfesionales_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering)
        Dim DataRowsCollection As System.Collections.ArrayList
        Try
            ' Results from the simple search panel. The three outcomes, zero, one or several rows,
            ' go to a message, direct selection, or the results window.
            If iCuentaResultados = 0 Then
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextBusquedaSinResultados"))
            ElseIf iCuentaResultados = 1 Then
                DataRowsCollection = New System.Collections.ArrayList(1)
                DataRowsCollection.Add(dTablaResultados.Rows(0))
                ' A single row is passed on with the panel's entity type, through the same handler
                ' the advanced search uses.
                oGestorBusquedaAvanzada_DataSelected(m_frmfichaprofesional.PanelBusquedaSencillaProfesionales.EntidadABuscar, DataRowsCollection)
            Else
                ' Assigning the new window to the WithEvents field connects its DataSelected to
                ' m_frmResultadosBusqueda_DataSelected. Ordering, count and query are copied so
                ' the window can page on its own. ShowDialog blocks until a selection, through
                ' DataSelected, closes and disposes it, or until the user closes it.
                m_frmResultadosBusqueda = New FormResultados
                m_frmResultadosBusqueda.EntidadABuscar = m_frmfichaprofesional.PanelBusquedaSencillaProfesionales.EntidadABuscar
                m_frmResultadosBusqueda.OrderingColumn = iOrderingColumn
                m_frmResultadosBusqueda.OrderingDirection = iOrderingDirection
                m_frmResultadosBusqueda.RegisterCount = iCuentaResultados
                m_frmResultadosBusqueda.Consulta = m_frmfichaprofesional.PanelBusquedaSencillaProfesionales.Consulta
                m_frmResultadosBusqueda.MultipleSelection = False
                m_frmResultadosBusqueda.BasicColumns = dColumnasBasicas
                m_frmResultadosBusqueda.Bind(dTablaResultados)
                m_frmResultadosBusqueda.ShowBasicColumnsOnly()
                EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)
                m_frmResultadosBusqueda.ShowDialog()
            End If
        Catch eLogSaved As Generic.Log.LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            ' The result count and the filter text are logged together with the exception.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, iCuentaResultados, sFiltro)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Rows picked in a results window take exactly the same path as a selection from the advanced
    ''' search.
    ''' </summary>
    Private Sub m_frmResultadosBusqueda_DataSelected(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Handles m_frmResultadosBusqueda.DataSelected
        oGestorBusquedaAvanzada_DataSelected(iEntidad, DataRowsCollection)
    End Sub

    ''' <summary>
    ''' Each call creates a fresh manager for the given entity type and the connected user, and asks
    ''' it to show its filter screen. Its FormShow and DataSelected events are handled below.
    ''' </summary>
    Friend Sub PanelBusquedaSencillaProfesionales_MostrarBusquedaAvanzada(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables)

        Try

            oGestorBusquedaAvanzada = New GestorBusquedaAvanzada(m_frmfichaprofesional, iEntidad, EstadoDeUsuario.UsuarioConectado)
            oGestorBusquedaAvanzada.MostrarFiltros()

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, CInt(iEntidad).ToString)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The form from the advanced search is cast to FormResultados and stored in
    ''' m_frmResultadosBusqueda, so that CerrarFormularioDeResultadosDeBusqueda can close it after a
    ''' selection. Any other form type fails the cast and is logged. It is styled the same way as
    ''' the simple-search results and shown modally.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_FormShow(ByVal form As WinForm) Handles oGestorBusquedaAvanzada.FormShow

        Try
            m_frmResultadosBusqueda = CType(form, FormResultados)

            EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)

            m_frmResultadosBusqueda.ShowDialog()

        Catch slEx1 As LogSavedException
            Throw slEx1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Advanced-search selections, results-window selections and single simple-search results all
    ''' end in DataSelected.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidadBuscable As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Handles oGestorBusquedaAvanzada.DataSelected

        Try
            DataSelected(iEntidadBuscable, DataRowsCollection)
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos auxiliares en las búsquedas"

    ''' <summary>
    ''' Hides, closes and disposes the current results window, then forgets it. The simple search
    ''' text is cleared only in that case.
    ''' </summary>
    Private Sub CerrarFormularioDeResultadosDeBusqueda()

        Try
            If Not m_frmResultadosBusqueda Is Nothing Then
                m_frmResultadosBusqueda.Hide()
                m_frmResultadosBusqueda.Close()
                m_frmResultadosBusqueda.Dispose()
                m_frmResultadosBusqueda = Nothing

                m_frmfichaprofesional.PanelBusquedaSencillaProfesionales.LimpiarTextoBusqueda()
            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Gives results windows a tool-window look centred on screen, with no minimize or maximize
    ''' button, and lets Escape close them.
    ''' </summary>
    Private Sub EstablecerAspectoFormularioResultados(ByRef frmResultados As FormResultados)

        Try

            frmResultados.FormBorderStyle = FormBorderStyle.SizableToolWindow
            frmResultados.StartPosition = FormStartPosition.CenterScreen
            frmResultados.MaximizeBox = False
            frmResultados.MinimizeBox = False

            frmResultados.CerrarPulsandoEscape = True

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Escape closes and disposes the sending window; other keys are ignored. The sender must be a
    ''' FormResultados, or the cast fails and is logged with the sender and key code.
    ''' </summary>
    Public Sub CerrarPulsandoEscapeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Escape Then
                Dim frmResultados As FormResultados

                frmResultados = CType(sender, FormResultados)

                frmResultados.Hide()
                frmResultados.Close()
                frmResultados.Dispose()
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            Dim asInfo(1) As String
            asInfo(0) = sender.ToString
            asInfo(1) = CInt(e.KeyCode).ToString
            LogClient.SaveErrorInRemoteLogFile(ex, asInfo)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Propiedades para mostrar los datos de un Profesional obtenido de la BBDD"

    ''' <summary>
    ''' Does nothing while m_dSetDatosProfesional is Nothing, so the ChangeLanguage call before any
    ''' selection is harmless. Otherwise it fills the person or organism panel, locks both radios,
    ''' and then loads type, percentage, address, phone and mail, each only if its table exists.
    ''' </summary>
    Private Sub CargarDatosEncarganteEnControles()

        Try

            If Not m_dSetDatosProfesional Is Nothing Then

                If Not m_dSetDatosProfesional.Tables("DatosBasicos") Is Nothing Then

                    ' -1 in the selected row's TipoOrganismo marks a person, and any other value
                    ' an organism. The radio not chosen is disabled first, and both are disabled
                    ' just below.
                    If m_iTipoOrganismo = -1 Then
                        m_frmfichaprofesional.WinRadioPersona.Checked = True
                        m_frmfichaprofesional.WinRadioOrganismo.Enabled = False

                        CargaDatosPersonaEnControles()
                    Else
                        m_frmfichaprofesional.WinRadioOrganismo.Checked = True
                        m_frmfichaprofesional.WinRadioPersona.Enabled = False

                        CargaDatosOrganismoEnControles()
                    End If
                    'La persona o el organismo no puede cambiarse
                    m_frmfichaprofesional.WinRadioPersona.Enabled = False
                    m_frmfichaprofesional.WinRadioOrganismo.Enabled = False

                    ' Reads the same first DatosBasicos row for the professional type and the
                    ' colegiado number.
                    CargaDatosTipoEncarganteEnControles()

                End If

                If Not m_dSetDatosProfesional.Tables("DatosPorcentaje") Is Nothing Then
                    CargaPorcentajeEnControles()
                End If

                If Not m_dSetDatosProfesional.Tables("DatosDireccion") Is Nothing Then
                    CargaDireccionEnControles()
                End If

                If Not m_dSetDatosProfesional.Tables("DatosTelefono") Is Nothing Then
                    CargaTelefonoEnControles()
                End If

                If Not m_dSetDatosProfesional.Tables("DatosEmail") Is Nothing Then
                    CargaMailEnControles()
                End If

                ' Kept hidden after loading, matching the state Load leaves them in.
                m_frmfichaprofesional.WinComboTipoDomicilio.Visible = False
                m_frmfichaprofesional.WinComboTipoMail.Visible = False

            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Fills the person panel from the first DatosBasicos row. With no row, every text is emptied
    ''' and every flag cleared. An architect's colegiado id starts the photo load, and the architect
    ''' flag decides whether the person panel and the address group are read-only.
    ''' </summary>
    Private Sub CargaDatosPersonaEnControles()
        Dim oDatosBasicos As DataRow
        Dim bExiste As Boolean

        Try

            If (m_dSetDatosProfesional.Tables("DatosBasicos").Rows.Count > 0) Then
                oDatosBasicos = m_dSetDatosProfesional.Tables("DatosBasicos").Rows(0)
                bExiste = True
            Else
                bExiste = False
            End If

            ' bExiste comes first in each AndAlso, so the row variable, unassigned when the table
            ' is empty, is never read.
            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Nif"))) Then
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxNIF.Text = CType(oDatosBasicos("Nif"), String)
            Else
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxNIF.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Observaciones"))) Then
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxObservaciones.Text = CType(oDatosBasicos("Observaciones"), String)
            Else
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxObservaciones.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Nombre"))) Then
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxNombre.Text = CType(oDatosBasicos("Nombre"), String)
            Else
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxNombre.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Apellido1"))) Then
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxPApellido.Text = CType(oDatosBasicos("Apellido1"), String)
            Else
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxPApellido.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Apellido2"))) Then
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxSApellido.Text = CType(oDatosBasicos("Apellido2"), String)
            Else
                m_frmfichaprofesional.ucDatosPersona.WinTextBoxSApellido.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Fecha_Nacimiento"))) Then
                m_frmfichaprofesional.ucDatosPersona.WinDateTimePickerNacimiento.Checked = True
                m_frmfichaprofesional.ucDatosPersona.WinDateTimePickerNacimiento.Value = CType(oDatosBasicos("Fecha_Nacimiento"), Date)
            Else
                m_frmfichaprofesional.ucDatosPersona.WinDateTimePickerNacimiento.Checked = False
            End If

            ' Both radios are reset first, so a null Sexo, or any value other than H or M, leaves
            ' neither checked instead of keeping the previous record's choice.
            m_frmfichaprofesional.ucDatosPersona.WinRadioButtonHombre.Checked = False
            m_frmfichaprofesional.ucDatosPersona.WinRadioButtonMujer.Checked = False
            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Sexo"))) Then
                If oDatosBasicos("Sexo") = "H" Then
                    m_frmfichaprofesional.ucDatosPersona.WinRadioButtonHombre.Checked = True
                    m_frmfichaprofesional.ucDatosPersona.WinRadioButtonMujer.Checked = False
                End If
                If oDatosBasicos("Sexo") = "M" Then
                    m_frmfichaprofesional.ucDatosPersona.WinRadioButtonHombre.Checked = False
                    m_frmfichaprofesional.ucDatosPersona.WinRadioButtonMujer.Checked = True
                End If
            End If

            If (bExiste AndAlso oDatosBasicos("EsEncargante")) Then
                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEncargante.Checked = True
            Else
                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEncargante.Checked = False
            End If

            If (bExiste AndAlso oDatosBasicos("EsEmpleado")) Then
                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEmpleado.Checked = True
            Else
                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEmpleado.Checked = False
            End If

            If (bExiste AndAlso oDatosBasicos("EsArquitecto")) Then
                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxArquitecto.Checked = True
                ' Without id_colegiado_actual no photo thread is started. m_iIdColegiado keeps the
                ' -1 set by LimpiarForm and the photo keeps the placeholder and a default cursor.
                If (bExiste AndAlso Not IsDBNull(oDatosBasicos("id_colegiado_actual"))) Then
                    m_iIdColegiado = CType(oDatosBasicos("id_colegiado_actual"), Integer)
                    CargarFotoColegiado()
                    m_frmfichaprofesional.ucDatosPersona.WinPictureBoxFotoCol.Cursor = Cursors.Hand
                Else
                    m_frmfichaprofesional.ucDatosPersona.WinPictureBoxFotoCol.Cursor = Cursors.Default
                End If

            Else
                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxArquitecto.Checked = False
            End If


            ' An architect's data is shown read-only, person and address alike. Other persons stay
            ' editable, but the three role checkboxes are locked, because they come from the
            ' stored record.
            If m_frmfichaprofesional.ucDatosPersona.WinCheckBoxArquitecto.Checked Then
                m_frmfichaprofesional.ucDatosPersona.ChangeDisplayMode(DisplayModes.View)
                m_frmfichaprofesional.WinGroupDireccionTelefonoMail.ChangeDisplayMode(DisplayModes.View)
            Else
                m_frmfichaprofesional.ucDatosPersona.ChangeDisplayMode(DisplayModes.Edit)

                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxArquitecto.Enabled = False
                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEncargante.Enabled = False
                m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEmpleado.Enabled = False

                m_frmfichaprofesional.WinGroupDireccionTelefonoMail.ChangeDisplayMode(DisplayModes.Edit)
            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Fills the organism panel from the first DatosBasicos row, following the same rules as the
    ''' person panel. It also binds the delegate entities, and for architecture firms switches the
    ''' panel and the address group to read-only.
    ''' </summary>
    Private Sub CargaDatosOrganismoEnControles()

        Dim oDatosBasicos As DataRow
        Dim bExiste As Boolean

        Try

            If (m_dSetDatosProfesional.Tables("DatosBasicos").Rows.Count > 0) Then
                oDatosBasicos = m_dSetDatosProfesional.Tables("DatosBasicos").Rows(0)
                bExiste = True
            Else
                bExiste = False
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Nif"))) Then
                m_frmfichaprofesional.ucDatosOrganismo.WinTextBoxNIF.Text = CType(oDatosBasicos("Nif"), String)
            Else
                m_frmfichaprofesional.ucDatosOrganismo.WinTextBoxNIF.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Observaciones"))) Then
                m_frmfichaprofesional.ucDatosOrganismo.WinTextBoxObservaciones.Text = CType(oDatosBasicos("Observaciones"), String)
            Else
                m_frmfichaprofesional.ucDatosOrganismo.WinTextBoxObservaciones.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Nombre"))) Then
                m_frmfichaprofesional.ucDatosOrganismo.WinTextBoxNombre.Text = CType(oDatosBasicos("Nombre"), String)
            Else
                m_frmfichaprofesional.ucDatosOrganismo.WinTextBoxNombre.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Id_Tipo_Organismo"))) Then
                m_frmfichaprofesional.ucDatosOrganismo.WinComboBoxTipos.SelectedValue = oDatosBasicos("Id_Tipo_Organismo")
            End If

            CargaEntidadesDelegadasEnControles()

            ' None on the delegate combo makes ComprobarCamposObligatorios skip the delegate
            ' requirement. In bCompruebaNuevoProfesionalExisteNif, the condition that tests this
            ' combo for NotMandatory is then False, so it has no effect.
            m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.CurrentEditionMode = EditionModes.None

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("Id_Tipo_Entidad"))) Then
                If (oDatosBasicos("Id_Tipo_Organismo") = ComponentesDeServidor.Constantes.TiposOrganismos.SociedadesDeArquitectura) Then
                    m_frmfichaprofesional.ucDatosOrganismo.ChangeDisplayMode(DisplayModes.View)
                    m_frmfichaprofesional.WinGroupDireccionTelefonoMail.ChangeDisplayMode(DisplayModes.View)
                Else
                    m_frmfichaprofesional.ucDatosOrganismo.ChangeDisplayMode(DisplayModes.Edit)
                    m_frmfichaprofesional.WinGroupDireccionTelefonoMail.ChangeDisplayMode(DisplayModes.Edit)
                End If

                If ComponentesDeServidor.Constantes.TORNERA Then
                    m_frmfichaprofesional.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
                    m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.Visible = False
                End If

            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Selects the stored professional type and shows the colegiado number. The number box is
    ''' emptied first, so a null id_colegiado leaves it blank. A null type changes nothing and keeps
    ''' the default selection.
    ''' </summary>
    Private Sub CargaDatosTipoEncarganteEnControles()

        Dim oDatosBasicos As DataRow
        Dim bExiste As Boolean

        Dim iTipoProfesional As Integer

        Try

            If (m_dSetDatosProfesional.Tables("DatosBasicos").Rows.Count > 0) Then
                oDatosBasicos = m_dSetDatosProfesional.Tables("DatosBasicos").Rows(0)
                bExiste = True
            Else
                bExiste = False
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosBasicos("id_tipo_profesional"))) Then
                iTipoProfesional = CInt(oDatosBasicos("id_tipo_profesional"))
                m_frmfichaprofesional.WinComboTipoProfesional.SelectedValue = iTipoProfesional
                m_frmfichaprofesional.WinTextBoxNumCol.Text = ""
                If Not IsDBNull(oDatosBasicos("id_colegiado")) Then
                    m_frmfichaprofesional.WinTextBoxNumCol.Text = CType(oDatosBasicos("id_colegiado"), String)
                End If
            Else
            End If


        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Shows the stored percentage as text, or an empty box when there is no row or the value is
    ''' null.
    ''' </summary>
    Private Sub CargaPorcentajeEnControles()
        Dim oDatosPorcentaje As DataRow
        Dim bExiste As Boolean

        Try
            If m_dSetDatosProfesional.Tables("DatosPorcentaje").Rows.Count > 0 Then
                oDatosPorcentaje = m_dSetDatosProfesional.Tables("DatosPorcentaje").Rows(0)
                bExiste = True
            Else
                bExiste = False
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosPorcentaje("Porcentaje"))) Then
                m_frmfichaprofesional.WinTextBoxPorcentaje.Text = CType(oDatosPorcentaje("Porcentaje"), String)
            Else
                m_frmfichaprofesional.WinTextBoxPorcentaje.Text = ""
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first address row into the controls and keeps its id for the save. The geographic
    ''' combos are set parent first: country, region, province, municipality. Each child list is
    ''' bound to the children of the selected parent, so a child value can only match once its
    ''' parent list has been bound.
    ''' </summary>
    Private Sub CargaDireccionEnControles()

        Dim oDatosDireccion As DataRow
        Dim bExiste As Boolean

        Try

            If m_dSetDatosProfesional.Tables("DatosDireccion").Rows.Count > 0 Then
                oDatosDireccion = m_dSetDatosProfesional.Tables("DatosDireccion").Rows(0)
                bExiste = True
            Else
                bExiste = False
            End If

            ' With no row or a null id, 0 is stored, and GuardarNuevoProfesional sends that 0 as
            ' the address id.
            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("Id_domicilio"))) Then
                m_iIdDomicilio = CType(oDatosDireccion("Id_domicilio"), Integer)
            Else
                m_iIdDomicilio = 0
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("Calle"))) Then
                m_frmfichaprofesional.WinTextBoxCalle.Text = CType(oDatosDireccion("Calle"), String)
            Else
                m_frmfichaprofesional.WinTextBoxCalle.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("Numero"))) Then
                m_frmfichaprofesional.WinTextBoxNumero.Text = CType(oDatosDireccion("Numero"), String)
            Else
                m_frmfichaprofesional.WinTextBoxNumero.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("Piso"))) Then
                m_frmfichaprofesional.WinTextBoxPiso.Text = CType(oDatosDireccion("Piso"), String)
            Else
                m_frmfichaprofesional.WinTextBoxPiso.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("Pais"))) Then
                m_frmfichaprofesional.WinComboPais.SelectedValue = oDatosDireccion("Pais")
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("Region"))) Then
                m_frmfichaprofesional.WinComboRegion.SelectedValue = oDatosDireccion("Region")
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("Provincia"))) Then
                m_frmfichaprofesional.WinComboProvincia.SelectedValue = oDatosDireccion("Provincia")
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("Municipio"))) Then
                m_frmfichaprofesional.WinComboMunicipio.SelectedValue = oDatosDireccion("Municipio")
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("CP"))) Then
                m_frmfichaprofesional.WinTextBoxCodPostal.Text = CType(oDatosDireccion("CP"), String)
            Else
                m_frmfichaprofesional.WinTextBoxCodPostal.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosDireccion("TipoDomicilio"))) Then
                m_frmfichaprofesional.WinComboTipoDomicilio.SelectedValue = oDatosDireccion("TipoDomicilio")
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the first phone row: its id goes to m_iIdTelefono (0 when absent), and the
    ''' number and type go to the controls.
    ''' </summary>
    Private Sub CargaTelefonoEnControles()
        Dim oDatosTelefono As DataRow
        Dim bExiste As Boolean

        Try
            If m_dSetDatosProfesional.Tables("DatosTelefono").Rows.Count > 0 Then
                oDatosTelefono = m_dSetDatosProfesional.Tables("DatosTelefono").Rows(0)
                bExiste = True
            Else
                bExiste = False
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosTelefono("Id_telefono"))) Then
                m_iIdTelefono = CType(oDatosTelefono("Id_telefono"), Integer)
            Else
                m_iIdTelefono = 0
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosTelefono("Telefono"))) Then
                m_frmfichaprofesional.WinTextBoxTelefono.Text = CType(oDatosTelefono("Telefono"), String)
            Else
                m_frmfichaprofesional.WinTextBoxTelefono.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosTelefono("Id_Tipo_Telefono"))) Then
                m_frmfichaprofesional.WinComboTipoTelefono.SelectedValue = oDatosTelefono("Id_Tipo_Telefono")
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the first mail row: its id goes to m_iIdMail (0 when absent), and the
    ''' address and the hidden type combo get the stored values.
    ''' </summary>
    Private Sub CargaMailEnControles()
        Dim oDatosEmail As DataRow
        Dim bExiste As Boolean

        Try
            If m_dSetDatosProfesional.Tables("DatosEmail").Rows.Count > 0 Then
                oDatosEmail = m_dSetDatosProfesional.Tables("DatosEmail").Rows(0)
                bExiste = True
            Else
                bExiste = False
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosEmail("Id_mail"))) Then
                m_iIdMail = CType(oDatosEmail("Id_mail"), Integer)
            Else
                m_iIdMail = 0
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosEmail("Mail"))) Then
                m_frmfichaprofesional.WinTextBoxMail.Text = CType(oDatosEmail("Mail"), String)
            Else
                m_frmfichaprofesional.WinTextBoxMail.Text = ""
            End If

            If (bExiste AndAlso Not IsDBNull(oDatosEmail("Id_Tipo_Mail"))) Then
                m_frmfichaprofesional.WinComboTipoMail.SelectedValue = oDatosEmail("Id_Tipo_Mail")
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds the delegate combo only when delegated entities exist, then selects the parent entity
    ''' from the first EntidadPadre row, if there is one.
    ''' </summary>
    Private Sub CargaEntidadesDelegadasEnControles()
        Dim oEntidadPadre As DataRow
        Dim bExiste As Boolean

        Try
            If m_dSetDatosProfesional.Tables("EntidadesDelegadas").Rows.Count > 0 Then
                bExiste = True
            Else
                bExiste = False
            End If

            If (bExiste) Then
                CargaComboEntidadesDelegadas(m_dSetDatosProfesional.Tables("EntidadesDelegadas"))
            End If

            If m_dSetDatosProfesional.Tables("EntidadPadre").Rows.Count > 0 Then
                oEntidadPadre = m_dSetDatosProfesional.Tables("EntidadPadre").Rows(0)
                bExiste = True
            Else
                bExiste = False
            End If

            If (bExiste) Then
                m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.SelectedValue = oEntidadPadre("Id_entidad_Padre")
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


#Region "Métodos auxiliares para la carga de los combos"

    ''' <summary>
    ''' Replaces the whole lookup cache and rebinds every combo in the current language. Countries
    ''' go first, which cascades through regions, provinces and municipalities. Then come organism
    ''' types, professional types, domicile types grouped for Encargante, phone types and mail
    ''' types.
    ''' </summary>
    Private Sub CargarCombos()
        Dim csContador As CacheBDCliente

        Try
            m_dSetTipos = New DataSet()
            csContador = New CacheBDCliente()

            CargaComboPaises()
            CargaComboTipos()


            ' Each lookup table is added to m_dSetTipos under the given name and bound with Nombre
            ' as the display text.
            csContador.DameTablaEnIdioma(m_dSetTipos, "TIPOS_Profesionales", "Id_Tipo_Profesional", ResourcesPool.ActualLanguage)
            m_frmfichaprofesional.WinComboTipoProfesional.DataSource = m_dSetTipos.Tables("TIPOS_Profesionales")
            m_frmfichaprofesional.WinComboTipoProfesional.DisplayMember = "Nombre"
            m_frmfichaprofesional.WinComboTipoProfesional.ValueMember = "TIPOS_Profesionales.Id_Tipo_Profesional"

            csContador.DameTablaAgrupadaEnIdioma(m_dSetTipos, "TIPOS_Domicilios", "ID_TIPO_DOMICILIO", ResourcesPool.ActualLanguage, ComponentesDeServidor.Constantes.AgrupadoresTipos.Encargante)

            m_frmfichaprofesional.WinComboTipoDomicilio.DataSource = m_dSetTipos.Tables("TIPOS_Domicilios")
            m_frmfichaprofesional.WinComboTipoDomicilio.DisplayMember = "Nombre"
            m_frmfichaprofesional.WinComboTipoDomicilio.ValueMember = "Tipos_Domicilios.Id_Tipo_Domicilio"

            'Carga del combo de tipos de teléfonos
            csContador.DameTablaEnIdioma(m_dSetTipos, "TIPOS_Telefonos", "Id_Tipo_Telefono", ResourcesPool.ActualLanguage)
            m_frmfichaprofesional.WinComboTipoTelefono.DataSource = m_dSetTipos.Tables("TIPOS_Telefonos")
            m_frmfichaprofesional.WinComboTipoTelefono.DisplayMember = "Nombre"
            m_frmfichaprofesional.WinComboTipoTelefono.ValueMember = "tipos_telefonos.Id_Tipo_Telefono"

            'Carga de el combo de tipos de mail
            csContador.DameTablaEnIdioma(m_dSetTipos, "TIPOS_Mail", "Id_Tipo_Mail", ResourcesPool.ActualLanguage)
            m_frmfichaprofesional.WinComboTipoMail.DataSource = m_dSetTipos.Tables("TIPOS_Mail")
            m_frmfichaprofesional.WinComboTipoMail.DisplayMember = "Nombre"
            m_frmfichaprofesional.WinComboTipoMail.ValueMember = "tipos_mail.Id_Tipo_Mail"


        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            csContador = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' New professionals get the organism type list without the four excluded entity types, and the
    ''' combo is editable. A loaded professional gets the full list, so its stored type can be
    ''' shown, and the combo is locked. For constants 5, 6, 7 and 8 the clause reads
    ''' "TIPOS_Organismos.Id_Tipo_Organismo not IN (5, 6, 7, 8)".
    ''' </summary>
    Private Sub CargaComboTipos()
        Dim sWhere As String

        Dim csContador As CacheBDCliente

        Try
            csContador = New CacheBDCliente

            If m_bEsNuevoProfesional Then
                sWhere = "TIPOS_Organismos.Id_Tipo_Organismo not IN (" & ComponentesDeServidor.Constantes.TiposEntidadesNoVisadas.ENTIDAD_PROMOTORA & ", " & _
                                                                          ComponentesDeServidor.Constantes.TiposEntidadesNoVisadas.ENTIDAD_CONTRATISTA & ", " & _
                                                                          ComponentesDeServidor.Constantes.TiposEntidadesNoVisadas.ENTIDAD_SUBCONTRATISTA & ", " & _
                                                                          ComponentesDeServidor.Constantes.TiposEntidadesNoVisadas.ENTIDAD_LABORATORIO & ")"
                m_frmfichaprofesional.ucDatosOrganismo.WinComboBoxTipos.Enabled = True
            Else
                sWhere = ""
                m_frmfichaprofesional.ucDatosOrganismo.WinComboBoxTipos.Enabled = False
            End If

            ' The cached table is dropped before refilling, because the filter differs between new
            ' and loaded professionals and a list built for the other mode must not be reused.
            If Not m_dSetTipos.Tables("TIPOS_Organismos") Is Nothing Then
                m_dSetTipos.Tables.Remove("TIPOS_Organismos")
            End If

            csContador.DameTablaEnIdioma(m_dSetTipos, "TIPOS_Organismos", "Id_Tipo_Organismo", ResourcesPool.ActualLanguage, sWhere)
            m_frmfichaprofesional.ucDatosOrganismo.WinComboBoxTipos.DataSource = m_dSetTipos.Tables("TIPOS_Organismos")
            m_frmfichaprofesional.ucDatosOrganismo.WinComboBoxTipos.DisplayMember = "Nombre"
            m_frmfichaprofesional.ucDatosOrganismo.WinComboBoxTipos.ValueMember = "TIPOS_Organismos.Id_Tipo_Organismo"

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            csContador = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Loads all areas of level 4 once. Level 1 fills Paises, 2 Regiones, 3 TIPOS_Provincias and 4
    ''' TIPOS_Municipios. A parent id of 0 or less only clears the selection. Otherwise the combo is
    ''' rebound to that parent's municipalities, sorted by name.
    ''' </summary>
    Private Sub CargaComboMunicipios(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim drRows() As DataRow
        Dim ds As DataSet
        Dim csContador As CacheBDCliente
        Try
            ds = Nothing
            csContador = New CacheBDCliente()

            If m_dSetTipos.Tables("TIPOS_Municipios") Is Nothing Then
                csContador.DameTablaSelect(m_dSetTipos, "TIPOS_Municipios", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, 4))
            End If
            If iIdAreaGeograficaPadre <= 0 Then
                m_frmfichaprofesional.WinComboMunicipio.SelectedValue = -1
            Else
                ' A parent of 8 selects rows where ID_Padre_area = 8, ordered by Nombre. The rows
                ' are merged into a fresh DataSet with their schema and key, so the combo gets its
                ' own table.
                drRows = m_dSetTipos.Tables("TIPOS_Municipios").Select("ID_Padre_area = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdAreaGeograficaPadre), "Nombre ASC")
                ds = New DataSet
                ds.Merge(drRows, True, MissingSchemaAction.AddWithKey)
                m_frmfichaprofesional.WinComboMunicipio.DataSource = ds
                m_frmfichaprofesional.WinComboMunicipio.DisplayMember = "Nombre"
                m_frmfichaprofesional.WinComboMunicipio.ValueMember = "Id_Area"
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            Dim asInfo(0) As String
            asInfo(0) = iIdAreaGeograficaPadre.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, asInfo)
            Throw New LogSavedException
        Finally
            csContador = Nothing
            If Not ds Is Nothing Then
                ds.Dispose()
            End If
            ds = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same filtering for provinces. Afterwards it always cascades to municipalities using the
    ''' province combo's current value, not the argument, so a cleared province also clears the
    ''' municipality list.
    ''' </summary>
    Private Sub CargaComboProvincias(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim drRows() As DataRow
        Dim ds As DataSet
        Dim csContador As CacheBDCliente
        Try
            ds = Nothing
            csContador = New CacheBDCliente
            If m_dSetTipos.Tables("TIPOS_Provincias") Is Nothing Then
                csContador.DameTablaSelect(m_dSetTipos, "TIPOS_Provincias", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, 3))
            End If

            iIdAreaGeograficaPadre = iIdAreaGeograficaPadre
            If iIdAreaGeograficaPadre <= 0 Then
                m_frmfichaprofesional.WinComboProvincia.SelectedValue = -1
                m_frmfichaprofesional.WinComboMunicipio.Enabled = False
            Else
                drRows = m_dSetTipos.Tables("TIPOS_Provincias").Select("ID_Padre_area = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdAreaGeograficaPadre), "Nombre ASC")
                ' When the parent has no provinces the previous binding is left as it is.
                If (drRows.Length > 0) Then
                    ds = New DataSet
                    ds.Merge(drRows, True, MissingSchemaAction.AddWithKey)
                    m_frmfichaprofesional.WinComboProvincia.DataSource = ds
                    m_frmfichaprofesional.WinComboProvincia.DisplayMember = "Nombre"
                    m_frmfichaprofesional.WinComboProvincia.ValueMember = "Id_Area"
                End If
            End If

            ' An empty province selection is Nothing, which CType turns into 0, so the
            ' municipality loader takes its 0-or-less branch.
            CargaComboMunicipios(CType(m_frmfichaprofesional.WinComboProvincia.SelectedValue, Integer))
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            Dim asInfo(0) As String
            asInfo(0) = iIdAreaGeograficaPadre.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, asInfo)
            Throw New LogSavedException
        Finally
            csContador = Nothing
            If Not ds Is Nothing Then
                ds.Dispose()
            End If
            ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other levels, the region table is only loaded when a positive country id arrives.
    ''' It then cascades to provinces with the region combo's current value, and Nothing becomes 0
    ''' there.
    ''' </summary>
    Private Sub CargaComboRegiones(Optional ByVal iIdAreaGeograficaPadre As Integer = -1)
        Dim drRows() As DataRow
        Dim ds As DataSet
        Dim csContador As CacheBDCliente
        Try
            ds = Nothing
            csContador = New CacheBDCliente
            If iIdAreaGeograficaPadre <= 0 Then
                m_frmfichaprofesional.WinComboRegion.SelectedValue = -1
                m_frmfichaprofesional.WinComboProvincia.Enabled = False
            Else
                If m_dSetTipos.Tables("Regiones") Is Nothing Then
                    csContador.DameTablaSelect(m_dSetTipos, "Regiones", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, 2))
                End If
                drRows = m_dSetTipos.Tables("Regiones").Select("ID_Padre_area = " & Database.Item("DBCache").QueryLiteral.FromNumber(iIdAreaGeograficaPadre), "Nombre ASC")
                If (drRows.Length > 0) Then
                    ds = New DataSet
                    ds.Merge(drRows, True, MissingSchemaAction.AddWithKey)
                    m_frmfichaprofesional.WinComboRegion.DataSource = ds
                    m_frmfichaprofesional.WinComboRegion.DisplayMember = "Nombre"
                    m_frmfichaprofesional.WinComboRegion.ValueMember = "Id_Area"
                End If
            End If

            CargaComboProvincias(m_frmfichaprofesional.WinComboRegion.SelectedValue)

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            Dim asInfo(0) As String
            asInfo(0) = iIdAreaGeograficaPadre.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, asInfo)
            Throw New LogSavedException
        Finally
            csContador = Nothing
            If Not ds Is Nothing Then
                ds.Dispose()
            End If
            ds = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Countries are bound without a filter; binding selects a country, and its value starts the
    ''' region, province and municipality cascade.
    ''' </summary>
    Private Sub CargaComboPaises()
        Dim csContador As CacheBDCliente

        Try
            csContador = New CacheBDCliente()
            If m_dSetTipos.Tables("Paises") Is Nothing Then
                csContador.DameTablaSelect(m_dSetTipos, "Paises", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, 1))
            End If
            m_frmfichaprofesional.WinComboPais.DataSource = m_dSetTipos.Tables("Paises")
            m_frmfichaprofesional.WinComboPais.DisplayMember = "Nombre"
            m_frmfichaprofesional.WinComboPais.ValueMember = "Id_Area"
            CargaComboRegiones(m_frmfichaprofesional.WinComboPais.SelectedValue)

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The delegate combo shows Nombre and returns Id_Entidad, which is what
    ''' CargaEntidadesDelegadasEnControles matches against Id_entidad_Padre.
    ''' </summary>
    Private Sub CargaComboEntidadesDelegadas(ByVal dTableSource As DataTable)

        Try
            m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.DataSource = dTableSource
            m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.DisplayMember = "Nombre"
            m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.ValueMember = "Id_Entidad"
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos auxiliares para seleccionar valores por defecto en los combos y componentes"
    ''' <summary>
    ''' Applies the default country, region and domicile, phone and mail types. Province is enabled
    ''' but left on 0, and municipality is disabled until a province is picked. The organism type
    ''' starts as TIPOS_NO_DEFINIDOS.
    ''' </summary>
    Private Sub SeleccionarValoresPorDefectoEnCombos()
        Dim iDefaultPais As Integer = 100
        Dim iDefaultRegion As Integer = 71
        Dim iDefaultProvincia As Integer = 2

        Try
            m_frmfichaprofesional.ucDatosOrganismo.WinComboBoxTipos.SelectedValue = ComponentesDeServidor.Constantes.TiposOrganismos.TIPOS_NO_DEFINIDOS

            ' Country is set before region, so the region list belongs to the default country when
            ' its value is assigned.
            m_frmfichaprofesional.WinComboPais.SelectedValue = iDefaultPais
            m_frmfichaprofesional.WinComboRegion.SelectedValue = iDefaultRegion
            m_frmfichaprofesional.WinComboProvincia.Enabled = True
            m_frmfichaprofesional.WinComboProvincia.SelectedValue = 0
            m_frmfichaprofesional.WinComboMunicipio.Enabled = False
            m_frmfichaprofesional.WinComboMunicipio.SelectedValue = 0

            ' The guard covers the state before ChangeLanguage binds the combo; with no items
            ' there is no index 0.
            If (m_frmfichaprofesional.WinComboTipoProfesional.Items.Count > 0) Then
                m_frmfichaprofesional.WinComboTipoProfesional.SelectedIndex = 0
            End If

            m_frmfichaprofesional.WinComboTipoDomicilio.SelectedValue = ComponentesDeServidor.Constantes.TiposDomicilios.Particular

            m_frmfichaprofesional.WinComboTipoTelefono.SelectedValue = ID_TIPO_TELEFONO_PARTICULAR_FIJO

            m_frmfichaprofesional.WinComboTipoMail.SelectedValue = ID_TIPO_MAIL_VISADOS_TORTAFEN
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Starts as a person with equitable share. The search panel looks for both persons and
    ''' organisms and searches on Return, and the role checkboxes are disabled because only loaded
    ''' data sets them.
    ''' </summary>
    Private Sub SeleccionarValoresPorDefectoEnComponentes()
        Try
            m_frmfichaprofesional.WinRadioPersona.Checked = True
            m_frmfichaprofesional.PanelBusquedaSencillaProfesionales.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.PersonasYOrganismos
            m_frmfichaprofesional.PanelBusquedaSencillaProfesionales.HabilitaRetornoParaBuscar = True

            m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEncargante.Checked = False
            m_frmfichaprofesional.ucDatosPersona.WinLabelTipoPersona.Enabled = False
            m_frmfichaprofesional.ucDatosPersona.WinCheckBoxArquitecto.Enabled = False
            m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEmpleado.Enabled = False
            m_frmfichaprofesional.ucDatosPersona.WinCheckBoxEncargante.Enabled = False

            m_frmfichaprofesional.WinRadioPersona.Enabled = True
            m_frmfichaprofesional.WinRadioOrganismo.Enabled = True

            m_frmfichaprofesional.WinCheckBoxPorcentajeEquitativo.Checked = True
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Cambiar idioma"
    ''' <summary>
    ''' Runs the reload only on the first call or after a language change: title, the whole lookup
    ''' cache, default selections, then the loaded professional if there is one. The flags are
    ''' updated afterwards, so the next call with the same language does nothing.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try

            If (m_iCurrentLanguage <> ResourcesPool.ActualLanguage) OrElse (m_bLenguajeCargado = False) Then


                EstablecerTituloSolapa()

                'Carga del combo
                CargarCombos()

                ' Defaults are applied before the loaded record, so a shown professional's values
                ' overwrite them.
                SeleccionarValoresPorDefectoEnCombos()
                ' Si no es un profesional nuevo.
                CargarDatosEncarganteEnControles()

            End If

            m_bLenguajeCargado = True
            m_iCurrentLanguage = ResourcesPool.ActualLanguage

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Métodos auxiliares para la gestión de modos de columnas de controles (Edición, Sólo Lectura ...)"
    ''' <summary>
    ''' Read-only presentation. Aceptar is disabled, only the checked radio stays visible, and every
    ''' group is set to View.
    ''' </summary>
    Private Sub CambiarAModoVista()
        Try
            m_frmfichaprofesional.WinButtonAceptar.Enabled = False

            If m_frmfichaprofesional.WinRadioPersona.Checked = True Then
                m_frmfichaprofesional.WinRadioPersona.ChangeDisplayMode(DisplayModes.View)
                m_frmfichaprofesional.WinRadioOrganismo.Visible = False
            End If

            If m_frmfichaprofesional.WinRadioOrganismo.Checked = True Then
                m_frmfichaprofesional.WinRadioOrganismo.ChangeDisplayMode(DisplayModes.View)
                m_frmfichaprofesional.WinRadioPersona.Visible = False
            End If

            m_frmfichaprofesional.ucDatosPersona.ChangeDisplayMode(DisplayModes.View)
            m_frmfichaprofesional.ucDatosOrganismo.ChangeDisplayMode(DisplayModes.View)
            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frmfichaprofesional.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
                m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.Visible = False
            End If

            m_frmfichaprofesional.WinGroupCaracteristicasEncargante.ChangeDisplayMode(DisplayModes.View)
            m_frmfichaprofesional.WinGroupDireccionTelefonoMail.ChangeDisplayMode(DisplayModes.View)
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Enables Aceptar and puts both radios, both panels and both groups into Edit mode. Under
    ''' TORNERA the delegate NIF controls stay hidden.
    ''' </summary>
    Private Sub CambiarAModoEdicion()
        Try
            m_frmfichaprofesional.WinButtonAceptar.Enabled = True

            m_frmfichaprofesional.WinRadioPersona.ChangeDisplayMode(DisplayModes.Edit)
            m_frmfichaprofesional.WinRadioOrganismo.ChangeDisplayMode(DisplayModes.Edit)
            m_frmfichaprofesional.ucDatosPersona.ChangeDisplayMode(DisplayModes.Edit)
            m_frmfichaprofesional.ucDatosOrganismo.ChangeDisplayMode(DisplayModes.Edit)
            m_frmfichaprofesional.WinGroupCaracteristicasEncargante.ChangeDisplayMode(DisplayModes.Edit)
            m_frmfichaprofesional.WinGroupDireccionTelefonoMail.ChangeDisplayMode(DisplayModes.Edit)

            If ComponentesDeServidor.Constantes.TORNERA Then
                m_frmfichaprofesional.ucDatosOrganismo.WinLabelNifDelegado.Visible = False
                m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.Visible = False
            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Métodos auxiliares para la gestión de las búsquedas, inserciones y actualizaciones en BBDD"

    ''' <summary>
    ''' Returns True when the entry may be saved. bIncorrectoPorcentaje starts True and becomes
    ''' False once a specific message has been shown, or the form has been cleared after the firm
    ''' question, so the generic TextFaltanDatos message is not added on top.
    ''' </summary>
    Private Function ComprobarCamposObligatorios() As Boolean
        Dim fPorcentaje As Single
        Dim bIncorrectoPorcentaje As Boolean
        Dim bCampoRellenado As Boolean
        Dim bConfirmacion As Boolean
        Try
            bCampoRellenado = True
            bIncorrectoPorcentaje = True
            With m_frmfichaprofesional
                If .WinRadioPersona.Checked Then

                    'Persona profesional: nif, nombre Y PRIMER APELLIDO obligatorios
                    If (.ucDatosPersona.WinTextBoxNIF.Text.Trim() = "") OrElse _
                        (.ucDatosPersona.WinTextBoxNombre.Text.Trim() = "") OrElse _
                        (.ucDatosPersona.WinTextBoxPApellido.Text.Trim() = "") Then
                        bCampoRellenado = False
                    End If
                Else

                    'Organismo profesional: nif, nombre Y tipo OBLIGATORIOS
                    If (.ucDatosOrganismo.WinTextBoxNIF.Text.Trim() = "") OrElse _
                       (.ucDatosOrganismo.WinTextBoxNombre.Text.Trim() = "") OrElse _
                       (.ucDatosOrganismo.WinComboBoxTipos.SelectedValue Is Nothing) Then
                        bCampoRellenado = False
                    End If

                    ' The delegate NIF is required only while its combo is editable. Under
                    ' TORNERA that combo is hidden on every load path.
                    If .ucDatosOrganismo.comboNifDelegado.CurrentEditionMode = EditionModes.NotMandatory Then
                        If .ucDatosOrganismo.comboNifDelegado.SelectedValue Is Nothing Then
                            bCampoRellenado = False
                        End If
                    End If

                End If

                ' An empty phone forces type 1, the same value as
                ' ID_TIPO_TELEFONO_PARTICULAR_FIJO, and makes the type optional, so the saved
                ' phone row always carries a type.
                If .WinTextBoxTelefono.Text.Trim = "" Then
                    .WinComboTipoTelefono.SelectedValue = 1
                    .WinComboTipoTelefono.CurrentEditionMode = EditionModes.None
                End If

                ' Only the first failing condition of this ElseIf chain is checked. The mail
                ' requirement for PERSONA_VISADOR is reached only when type and percentage pass,
                ' and then focus goes to the mail box.
                If (.WinComboTipoProfesional.SelectedValue Is Nothing) Then
                    bCampoRellenado = False
                ElseIf ((.WinTextBoxPorcentaje.Text.Trim() = "") AndAlso (Not .WinCheckBoxPorcentajeEquitativo.Checked)) Then
                    bCampoRellenado = False
                ElseIf ((.WinTextBoxMail.Text.Trim() = "" Or .WinComboTipoMail.SelectedValue Is Nothing) AndAlso _
                        (Not .WinComboTipoProfesional.SelectedValue Is Nothing AndAlso (.WinComboTipoProfesional.SelectedValue = ComponentesDeServidor.Constantes.TiposProfesionales.PERSONA_VISADOR))) Then
                    bCampoRellenado = False
                    .WinTextBoxMail.Focus()
                End If


                'Comprobaciones numérica del porcentaje
                If Not .WinCheckBoxPorcentajeEquitativo.Checked Then
                    ' fPorcentaje is reset to -1 before the conversion, so text that does not
                    ' parse also fails the range test below. "150" converts but is out of range,
                    ' while "0" and "100" pass. CSng follows the current culture's decimal
                    ' separator.
                    Try
                        fPorcentaje = -1
                        fPorcentaje = CSng(.WinTextBoxPorcentaje.Text.Trim())
                    Catch ex As Exception
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextNoEsPorcentaje"))
                        .WinTextBoxPorcentaje.Focus()
                        bCampoRellenado = False
                        bIncorrectoPorcentaje = False
                    End Try

                    If (fPorcentaje < 0) Or (fPorcentaje > 100) Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextNoEsPorcentaje"))
                        .WinTextBoxPorcentaje.Focus()
                        bCampoRellenado = False
                        bIncorrectoPorcentaje = False
                    End If
                End If

                'Se si dan en Aceptar de esta manera se comprueban si es el nuevo profesional tiene como 
                'tipo visador Constantes.TiposOrganismos.SociedadesDeArquitectura, si es asi es requisito sine quo
                'non que el profesional se aun arquitecto (la misma persona).
                If (bCampoRellenado And .WinRadioOrganismo.Checked) Then
                    If ((Not .ucDatosOrganismo.WinComboBoxTipos.SelectedValue Is Nothing) AndAlso _
                        (.ucDatosOrganismo.WinComboBoxTipos.SelectedValue = ComponentesDeServidor.Constantes.TiposOrganismos.SociedadesDeArquitectura)) Then

                        'pregunto si es un arquitecto y no una sociedad
                        bConfirmacion = WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageProfesionalSociedadArquitectura"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No

                        If bConfirmacion Then
                            .Refresh()
                            bCampoRellenado = False
                            bIncorrectoPorcentaje = False
                            Me.LimpiarForm()
                            .ucDatosPersona.WinTextBoxNIF.Focus()
                        End If
                    End If
                End If
            End With

            'Caso particular visados tortafen estudio: quitamos la notificación de que faltan campos si estamos en el arquitecto
            If ComponentesDeServidor.Constantes.TORNERA AndAlso m_frmfichaprofesional.ucDatosPersona.WinCheckBoxArquitecto.Checked AndAlso bIncorrectoPorcentaje Then
                bCampoRellenado = True    'El método devuelve True si es correcto, False si es incorrecto
            End If

            ' The generic missing-data message appears only when something failed and no specific
            ' message was already shown.
            If bIncorrectoPorcentaje AndAlso (Not bCampoRellenado) Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
            End If

            Return bCampoRellenado

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Packs the form into a DataSet of five one-row tables and sends it to ActualizarProfesional
    ''' along with the new-professional flag, the expediente, the document and the user. The
    ''' returned entity id is what WinButtonAceptar_Click compares with -1.
    ''' </summary>
    Private Function GuardarNuevoProfesional() As Integer
        Dim dsetProfesional As DataSet
        Dim dtableProfesional As DataTable
        Dim dtableDireccion As DataTable
        Dim dtableTelefono As DataTable
        Dim dtableEmail As DataTable
        Dim dtablePorcentaje As DataTable

        ' Upper bounds, not sizes: 14 gives 15 values for the 15 DatosBasicos columns, 2 gives 3,
        ' and 6 gives 7, matching each table's columns one to one.
        Dim oValoresDatosProfesional(14) As Object
        Dim oValoresDatosPorcentaje(2) As Object
        Dim oValoresDatosDireccion(6) As Object
        Dim oValoresDatosTelefono(2) As Object
        Dim oValoresDatosEmail(2) As Object

        Dim iIdEntidad As Integer

        Dim fPorcentaje As Single

        Dim oEntidadProfesional As ComponentesDeServidor.Entidades.Encargante

        Dim oFirmaDigital As ComponentesDeServidor.Seguridad.FirmaDigital

        Try

            dsetProfesional = New DataSet()
            dtableProfesional = New DataTable("DatosBasicos")
            dtablePorcentaje = New DataTable("DatosPorcentaje")
            dtableDireccion = New DataTable("DatosDireccion")
            dtableTelefono = New DataTable("DatosTelefono")
            dtableEmail = New DataTable("DatosEmail")

            'Damos la estructura al DataTable de los datos Personales
            dtableProfesional.Columns.Add("Id_entidad", Type.GetType("System.Int32"))
            ' Columns are added in the order the value arrays fill them, because Rows.Add with an
            ' object array assigns by position and not by name.
            dtableProfesional.Columns.Add("Id_tipo_entidad", Type.GetType("System.Int32"))
            dtableProfesional.Columns.Add("Id_tipo_organismo", Type.GetType("System.Int32"))
            dtableProfesional.Columns.Add("nif", Type.GetType("System.String"))
            dtableProfesional.Columns.Add("nombre", Type.GetType("System.String"))
            dtableProfesional.Columns.Add("apellido1", Type.GetType("System.String"))
            dtableProfesional.Columns.Add("apellido2", Type.GetType("System.String"))
            dtableProfesional.Columns.Add("fecha_nacimiento", Type.GetType("System.DateTime"))
            dtableProfesional.Columns.Add("observaciones", Type.GetType("System.String"))
            dtableProfesional.Columns.Add("sexo", Type.GetType("System.String"))
            dtableProfesional.Columns.Add("esArquitecto", Type.GetType("System.Boolean"))
            dtableProfesional.Columns.Add("esEmpleado", Type.GetType("System.Boolean"))
            dtableProfesional.Columns.Add("esEncargante", Type.GetType("System.Boolean"))
            dtableProfesional.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            dtableProfesional.Columns.Add("Id_Tipo_Profesional", Type.GetType("System.Int16"))

            'Damos la estructura al DataTable del Porcentaje
            dtablePorcentaje.Columns.Add("porcentaje", Type.GetType("System.Single"))
            dtablePorcentaje.Columns.Add("porcentajeEquitativo", Type.GetType("System.Boolean"))
            ' Firma is written as 1 on every save.
            dtablePorcentaje.Columns.Add("Firma", Type.GetType("System.Byte"))


            'Damos la estructura al DataTable de los datos de la Dirección
            dtableDireccion.Columns.Add("id_domicilio", Type.GetType("System.Int32"))
            dtableDireccion.Columns.Add("id_tipo_domicilio", Type.GetType("System.Int32"))
            dtableDireccion.Columns.Add("calle", Type.GetType("System.String"))
            dtableDireccion.Columns.Add("numero", Type.GetType("System.String"))
            dtableDireccion.Columns.Add("piso", Type.GetType("System.String"))
            dtableDireccion.Columns.Add("codigopostal", Type.GetType("System.String"))
            dtableDireccion.Columns.Add("municipio", Type.GetType("System.Int32"))

            'Damos la estructura al DataTable de los datos de Telefono
            dtableTelefono.Columns.Add("id_telefono", Type.GetType("System.Int32"))
            dtableTelefono.Columns.Add("id_tipo_telefono", Type.GetType("System.Int32"))
            dtableTelefono.Columns.Add("telefono", Type.GetType("System.String"))

            'Damos la estructura al DataTable de los datos de mail
            dtableEmail.Columns.Add("id_mail", Type.GetType("System.Int32"))
            dtableEmail.Columns.Add("id_tipo_mail", Type.GetType("System.Int32"))
            dtableEmail.Columns.Add("mail", Type.GetType("System.String"))

            ' Rellenamos los datos del profesional

            oValoresDatosProfesional(0) = m_iIdProfesional

            With m_frmfichaprofesional
                If .WinRadioPersona.Checked Then
                    oValoresDatosProfesional(1) = .WinComboTipoProfesional.SelectedValue 'Tipo profesional
                    ' Slot 1 lands in Id_tipo_entidad and carries the professional type. Slot 2
                    ' lands in Id_tipo_organismo: -1 for a person, the value load later reads as
                    ' "person", and the organism type for an organism.
                    oValoresDatosProfesional(2) = -1 'TipoEntidad
                    oValoresDatosProfesional(3) = .ucDatosPersona.WinTextBoxNIF.Text.Trim
                    oValoresDatosProfesional(4) = .ucDatosPersona.WinTextBoxNombre.Text.Trim
                    oValoresDatosProfesional(5) = .ucDatosPersona.WinTextBoxPApellido.Text.Trim
                    oValoresDatosProfesional(6) = .ucDatosPersona.WinTextBoxSApellido.Text.Trim
                    ' With the picker unchecked slot 7 stays Nothing, so the new row takes the
                    ' column's default instead of a date.
                    If .ucDatosPersona.WinDateTimePickerNacimiento.Checked Then
                        oValoresDatosProfesional(7) = .ucDatosPersona.WinDateTimePickerNacimiento.Value
                    End If

                    oValoresDatosProfesional(8) = .ucDatosPersona.WinTextBoxObservaciones.Text.Trim

                    ' Slot 9 is "H", "M", or left Nothing when neither radio is checked.
                    If .ucDatosPersona.WinRadioButtonHombre.Checked Then
                        oValoresDatosProfesional(9) = "H"
                    Else
                        If .ucDatosPersona.WinRadioButtonMujer.Checked Then
                            oValoresDatosProfesional(9) = "M"
                        End If
                    End If

                    If .ucDatosPersona.WinCheckBoxArquitecto.Checked Then
                        ' The three role checkboxes are written as 1 when checked and 0 when not,
                        ' in slots 10 to 12.
                        oValoresDatosProfesional(10) = 1 'True
                    Else
                        oValoresDatosProfesional(10) = 0 'False
                    End If

                    If .ucDatosPersona.WinCheckBoxEmpleado.Checked Then
                        oValoresDatosProfesional(11) = 1 'True
                    Else
                        oValoresDatosProfesional(11) = 0 'False
                    End If

                    If .ucDatosPersona.WinCheckBoxEncargante.Checked Then
                        oValoresDatosProfesional(12) = 1 'True
                    Else
                        oValoresDatosProfesional(12) = 0 'False
                    End If

                    oValoresDatosProfesional(13) = .WinTextBoxNumCol.Text.Trim
                    oValoresDatosProfesional(14) = .WinComboTipoProfesional.SelectedValue 'Tipo profesional

                Else

                    ' For an organism, surnames, birth date, sex, role flags and colegiado number
                    ' are left Nothing.
                    oValoresDatosProfesional(1) = .WinComboTipoProfesional.SelectedValue 'Tipo profesional
                    oValoresDatosProfesional(2) = .ucDatosOrganismo.WinComboBoxTipos.SelectedValue

                    oValoresDatosProfesional(3) = .ucDatosOrganismo.WinTextBoxNIF.Text.Trim
                    oValoresDatosProfesional(4) = .ucDatosOrganismo.WinTextBoxNombre.Text.Trim

                    oValoresDatosProfesional(8) = .ucDatosOrganismo.WinTextBoxObservaciones.Text.Trim
                    oValoresDatosProfesional(14) = .WinComboTipoProfesional.SelectedValue 'Tipo profesional
                End If

                ' Rellenamos los datos del porcentaje

                Try
                    ' A box that does not parse gives 0. For example, an empty box with equitable
                    ' share checked saves 0 together with equitable True.
                    fPorcentaje = CSng(.WinTextBoxPorcentaje.Text.Trim)
                Catch ex As Exception
                    fPorcentaje = 0
                End Try

                oValoresDatosPorcentaje(0) = fPorcentaje
                oValoresDatosPorcentaje(1) = .WinCheckBoxPorcentajeEquitativo.Checked
                oValoresDatosPorcentaje(2) = 1 'Valor de la firma


                ' Rellenamos los datos de la dirección

                oValoresDatosDireccion(0) = m_iIdDomicilio
                ' The hidden domicile and mail type combos still supply their default selections
                ' to the address and mail rows.
                oValoresDatosDireccion(1) = .WinComboTipoDomicilio.SelectedValue
                oValoresDatosDireccion(2) = .WinTextBoxCalle.Text.Trim
                oValoresDatosDireccion(3) = .WinTextBoxNumero.Text.Trim
                oValoresDatosDireccion(4) = .WinTextBoxPiso.Text.Trim
                oValoresDatosDireccion(5) = .WinTextBoxCodPostal.Text.Trim
                ' The municipality is whatever the combo returns, which may be Nothing if none was
                ' chosen.
                oValoresDatosDireccion(6) = .WinComboMunicipio.SelectedValue

                ' Rellenamos los datos del telefono
                oValoresDatosTelefono(0) = m_iIdTelefono
                oValoresDatosTelefono(1) = .WinComboTipoTelefono.SelectedValue
                oValoresDatosTelefono(2) = .WinTextBoxTelefono.Text.Trim


                ' Rellenamos los datos del mail
                oValoresDatosEmail(0) = m_iIdMail
                oValoresDatosEmail(1) = .WinComboTipoMail.SelectedValue
                oValoresDatosEmail(2) = .WinTextBoxMail.Text.Trim

            End With

            ' Each array becomes the single row of its table, by position.
            dtableProfesional.Rows.Add(oValoresDatosProfesional)
            dtablePorcentaje.Rows.Add(oValoresDatosPorcentaje)
            dtableDireccion.Rows.Add(oValoresDatosDireccion)
            dtableTelefono.Rows.Add(oValoresDatosTelefono)
            dtableEmail.Rows.Add(oValoresDatosEmail)

            dsetProfesional.Tables.Add(dtableProfesional)
            dsetProfesional.Tables.Add(dtablePorcentaje)
            dsetProfesional.Tables.Add(dtableDireccion)
            dsetProfesional.Tables.Add(dtableTelefono)
            dsetProfesional.Tables.Add(dtableEmail)

            oEntidadProfesional = New ComponentesDeServidor.Entidades.Encargante()

            ' With m_bEsNuevoProfesional False, the ids stored from the loaded record (entity,
            ' address, phone, mail) go with the data.
            iIdEntidad = oEntidadProfesional.ActualizarProfesional(dsetProfesional, m_bEsNuevoProfesional, Me.m_iIdExpediente, Me.m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)

            ' The signature step has its own Try, so a failure there is logged and swallowed: the
            ' save already happened and its id is still returned. It uses the person NIF box even
            ' when an organism is selected.
            Try
                If ComponentesDeServidor.Constantes.TORNERA Then
                    oFirmaDigital = New ComponentesDeServidor.Seguridad.FirmaDigital()

                    oFirmaDigital.ReemplazaEnInstanciasNuevaFirmasEntidadInexistente(-1, m_frmfichaprofesional.ucDatosPersona.WinTextBoxNIF.Text.Trim(), iIdEntidad, New Object() {EstadoDeUsuario.UsuarioConectado}, Nothing)
                End If
            Catch ex2 As Exception
                LogClient.SaveErrorInRemoteLogFile(ex2)
            End Try

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFirmaDigital = Nothing

        End Try

        Return iIdEntidad

    End Function

#End Region

#Region "Eventos auxiliares"

    ''' <summary>
    ''' A new country rebinds the regions. The region combo is enabled only for a positive id, and
    ''' province and municipality stay disabled until a region is picked.
    ''' </summary>
    Friend Sub WinComboPais_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            CargaComboRegiones(CType(m_frmfichaprofesional.WinComboPais.SelectedValue, Integer))
            If m_frmfichaprofesional.WinComboPais.SelectedValue <= 0 Then
                m_frmfichaprofesional.WinComboRegion.Enabled = False
            Else
                m_frmfichaprofesional.WinComboRegion.Enabled = True
            End If
            m_frmfichaprofesional.WinComboProvincia.Enabled = False
            m_frmfichaprofesional.WinComboMunicipio.Enabled = False

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            Dim asInfo(1) As String
            asInfo(0) = sender.ToString
            asInfo(1) = e.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, asInfo)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' A new region rebinds the provinces. With a positive region the province combo is enabled and
    ''' its selection and text are blanked, so no province from the old region stays shown.
    ''' </summary>
    Friend Sub WinComboRegion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            CargaComboProvincias(CType(m_frmfichaprofesional.WinComboRegion.SelectedValue, Integer))
            If m_frmfichaprofesional.WinComboRegion.SelectedValue <= 0 Then
                m_frmfichaprofesional.WinComboProvincia.Enabled = False
            Else
                m_frmfichaprofesional.WinComboProvincia.Enabled = True
                m_frmfichaprofesional.WinComboProvincia.SelectedIndex = -1
                m_frmfichaprofesional.WinComboProvincia.Text = ""
            End If
            m_frmfichaprofesional.WinComboMunicipio.Enabled = False
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            Dim asInfo(1) As String
            asInfo(0) = sender.ToString
            asInfo(1) = e.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, asInfo)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' A new province rebinds the municipalities, and a positive one enables the municipality combo
    ''' with an empty selection.
    ''' </summary>
    Friend Sub WinComboProvincia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            CargaComboMunicipios(CType(m_frmfichaprofesional.WinComboProvincia.SelectedValue, Integer))
            If m_frmfichaprofesional.WinComboProvincia.SelectedValue <= 0 Then
                m_frmfichaprofesional.WinComboMunicipio.Enabled = False
            Else
                m_frmfichaprofesional.WinComboMunicipio.Enabled = True
                m_frmfichaprofesional.WinComboMunicipio.SelectedIndex = -1
                m_frmfichaprofesional.WinComboMunicipio.Text = ""
            End If
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            Dim asInfo(1) As String
            asInfo(0) = sender.ToString
            asInfo(1) = e.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, asInfo)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Métodos de carga de la foto de un colegiado"

    ''' <summary>
    ''' The photo is fetched on a background thread so the web request does not freeze the form.
    ''' IsBackground keeps the thread from holding the process open at exit.
    ''' </summary>
    Private Sub CargarFotoColegiado()
        Dim t As Threading.Thread

        Try
            t = New Threading.Thread(AddressOf HiloCargarFotoColegiado)
            t.IsBackground = True
            t.Name = "HiloCargarFotoColegiado"
            t.Start()
        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads m_iIdColegiado once, so the result is tagged with the id it was requested for. The URL
    ''' is base, prefix, id and extension from the application settings, with the high or low
    ''' resolution extension chosen by CargarFotosAlta. For example, prefix "f", id 1234 and
    ''' extension ".jpg" give base followed by "f1234.jpg".
    ''' </summary>
    Private Sub HiloCargarFotoColegiado()
        Dim bCargaFotosAlta As Boolean
        Dim imagen As Bitmap
        Dim iIdColegiado As Integer
        Dim stream As Stream
        Dim request As WebRequest
        Dim responseFoto As WebResponse
        Dim sUrlFoto As String
        Dim sExtensionesFotos As String
        Dim sPrefijoFoto As String
        Dim sUrlFotosColegiados As String

        Try
            iIdColegiado = m_iIdColegiado
            sUrlFotosColegiados = ConfigurationSettings.AppSettings("URLFotosColegiado")
            bCargaFotosAlta = CBool(ConfigurationSettings.AppSettings("CargarFotosAlta"))

            If bCargaFotosAlta Then
                sExtensionesFotos = ConfigurationSettings.AppSettings("ExtensionFotosAlta")
            Else
                sExtensionesFotos = ConfigurationSettings.AppSettings("ExtensionFotosBaja")
            End If

            sPrefijoFoto = ConfigurationSettings.AppSettings("PrefijoArchivoFoto")

            sUrlFoto = sUrlFotosColegiados & sPrefijoFoto & iIdColegiado.ToString() & sExtensionesFotos

            ' Any failure to fetch the image, such as a missing file, raises WebException and
            ' leads to the placeholder image below.
            request = WebRequest.Create(sUrlFoto)
            responseFoto = request.GetResponse()
            stream = responseFoto.GetResponseStream()
            ' The copy does not depend on the response stream, which is closed below.
            Using imagenOrigen As New Bitmap(stream)
                imagen = New Bitmap(imagenOrigen)
            End Using

            'Establecemos el modo de presentación de la imagen, para que esta sea completamente visible
            m_frmfichaprofesional.Invoke(New MostrarFotoColegiadoDelegate(AddressOf MostrarFotoColegiado), New Object() {imagen, Cursors.Hand, iIdColegiado})

        Catch ex As WebException
            ' Controls may only be touched on the UI thread, so both the photo and the placeholder
            ' go through Invoke. If the form is already gone Invoke throws, and this inner Try
            ' discards that.
            Try
                m_frmfichaprofesional.Invoke(New MostrarFotoColegiadoDelegate(AddressOf MostrarFotoColegiado), New Object() {ResourcesPool.GetBitmap(KEY_IMG_NO_DISPONIBLE), Cursors.Default, iIdColegiado})
            Catch ex2 As Exception
            End Try

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            ' Other errors are only logged, not rethrown, so the background thread simply ends.
            LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            ' The response stream and response are closed whether or not the image loaded. The
            ' copied bitmap does not need them.
            If Not stream Is Nothing Then
                stream.Close()
                stream = Nothing
            End If

            If Not responseFoto Is Nothing Then
                responseFoto.Close()
                responseFoto = Nothing
            End If

            If Not request Is Nothing Then
                request = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Signature used to marshal the image, cursor and colegiado id to MostrarFotoColegiado through
    ''' Invoke.
    ''' </summary>
    Private Delegate Sub MostrarFotoColegiadoDelegate(ByVal imagen As Bitmap, ByVal oCursor As Cursor, ByVal iIdColegiado As Integer)

    ''' <summary>
    ''' Runs on the UI thread. StretchImage fits the whole photo into the box, and the Hand cursor
    ''' marks a real photo that can be opened in full.
    ''' </summary>
    Private Sub MostrarFotoColegiado(ByVal imagen As Bitmap, ByVal oCursor As Cursor, ByVal iIdColegiado As Integer)
        ' A photo for a colegiado that is no longer loaded is discarded.
        If iIdColegiado <> m_iIdColegiado Then
            Return
        End If
        m_frmfichaprofesional.ucDatosPersona.WinPictureBoxFotoCol.SizeMode = PictureBoxSizeMode.StretchImage
        m_frmfichaprofesional.ucDatosPersona.WinPictureBoxFotoCol.Image = imagen
        m_frmfichaprofesional.ucDatosPersona.WinPictureBoxFotoCol.Cursor = oCursor
    End Sub

    ''' <summary>
    ''' Opens the current picture, photo or placeholder, in a modal FormFoto styled with the shared
    ''' style.
    ''' </summary>
    Friend Sub ucdatospersona_FotoClick()
        Dim foto As FormFoto

        Try
            foto = New FormFoto(CType(m_frmfichaprofesional.ucDatosPersona.WinPictureBoxFotoCol.Image, Drawing.Bitmap), 224, 296, False)
            foto.ApplyStyle(Constantes.oEstilo)
            foto.ShowDialog()

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Métodos auxiliares para la validación de datos en los controles"
    ''' <summary>
    ''' Checks the text against the library's telephone pattern.
    ''' </summary>
    Private Function CheckTelefono(ByVal o As Object) As Boolean
        Dim regexp As New RegExpValidation

        Try
            Return regexp.Validate(o, RegExpValidation.TypeValidation.Telephone)

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Checks the text against the library's mail pattern.
    ''' </summary>
    Private Function CheckMail(ByVal o As Object) As Boolean
        Dim regexp As New RegExpValidation

        Try
            Return regexp.Validate(o, RegExpValidation.TypeValidation.Mail)

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Empty boxes are not checked, and the text is not trimmed, so a box holding only spaces is
    ''' validated as typed. A bad phone gives the phone message, a bad mail the mail message, and
    ''' both bad give the combined one, with one error dialog at most.
    ''' </summary>
    Private Function bCompruebaTelefonoYMail() As Boolean
        Dim bCorrecto As Boolean
        Dim ErrorKey As String

        Try
            bCorrecto = True

            'Telefono
            If Me.m_frmfichaprofesional.WinTextBoxTelefono.Text <> "" Then
                bCorrecto = CheckTelefono(Me.m_frmfichaprofesional.WinTextBoxTelefono.Text)
                If Not bCorrecto Then
                    ErrorKey = KEY_ERROR_EXPR_TFNO
                End If
            End If

            'Mail
            If Me.m_frmfichaprofesional.WinTextBoxMail.Text <> "" Then
                ' bCorrecto is only cleared here, so a phone failure is kept while the mail is
                ' checked. When both the phone and the mail are wrong, the message key becomes
                ' KEY_ERROR_EXPR_AMBOS.
                If Not CheckMail(Me.m_frmfichaprofesional.WinTextBoxMail.Text) Then
                    bCorrecto = False
                    If ErrorKey = KEY_ERROR_EXPR_TFNO Then
                        ErrorKey = KEY_ERROR_EXPR_AMBOS
                    Else
                        ErrorKey = KEY_ERROR_EXPR_EMAIL
                    End If
                End If
            End If

            If Not bCorrecto Then
                WinMsgForm.ShowError(ResourcesPool.GetString(ErrorKey))
            End If

            Return bCorrecto

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns True, which blocks the save, when a new professional's NIF already exists on the
    ''' server. A loaded professional always returns False. The NIF comes from whichever panel is
    ''' selected, and the field gets focus before the error is shown.
    ''' </summary>
    Private Function bCompruebaNuevoProfesionalExisteNif() As Boolean
        Dim bExisteNif As Boolean
        Dim dsProfesionalesDelegados As DataSet
        Dim entidad As ComponentesDeServidor.Entidad
        Dim sNifProfesional As String

        bExisteNif = False
        Try
            ' The lookup is skipped for an organism while its delegate NIF combo is editable; with
            ' the combo at None it runs as for any new entry.
            If m_bEsNuevoProfesional AndAlso Not (m_frmfichaprofesional.WinRadioOrganismo.Checked And _
               m_frmfichaprofesional.ucDatosOrganismo.comboNifDelegado.CurrentEditionMode = EditionModes.NotMandatory) Then

                sNifProfesional = ""
                If m_frmfichaprofesional.WinRadioPersona.Checked Then
                    sNifProfesional = m_frmfichaprofesional.ucDatosPersona.WinTextBoxNIF.Text.Trim
                Else
                    If m_frmfichaprofesional.WinRadioOrganismo.Checked Then
                        sNifProfesional = m_frmfichaprofesional.ucDatosOrganismo.WinTextBoxNIF.Text.Trim
                    End If
                End If

                entidad = New ComponentesDeServidor.Entidad()
                dsProfesionalesDelegados = entidad.CompruebaExisteNIFDevuelveEntidadesDelegadas(sNifProfesional)

                'Buscamos que exista el nif y que la entidad no sea un profesional
                ' puesto que estamos hablando de insertar una nueva.
                If dsProfesionalesDelegados.Tables("ExisteNif").Rows(0).Item("ExisteNif") = True Then
                    bExisteNif = True
                    If m_frmfichaprofesional.WinRadioPersona.Checked Then
                        m_frmfichaprofesional.ucDatosPersona.WinTextBoxNIF.Focus()
                    Else
                        If m_frmfichaprofesional.WinRadioOrganismo.Checked Then
                            m_frmfichaprofesional.ucDatosOrganismo.WinTextBoxNIF.Focus()
                        End If
                    End If

                    WinMsgForm.ShowError(ResourcesPool.GetString("TextExisteNif"))

                End If


            End If

        Catch slEx As LogSavedException
            Throw slEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bExisteNif

    End Function
#End Region


End Class
