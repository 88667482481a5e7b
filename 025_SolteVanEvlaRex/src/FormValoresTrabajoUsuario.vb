' Dialog for per-user working preferences: Load reads stored attribute values into the controls,
' and Accept writes the control values back. The constant TORNERA picks one of two layouts. One
' has a working-delegation picker, a registration date and a visa-lines count. The other has
' language, payment channel, warehouse, recent-files and explorer options. Load hides, shows and
' moves controls to match the layout. On Accept, values go back through a CacheBDCliente instance
' or through Utilidades.ActualizaValorDeAtributo, and colour choices are also copied into the
' shared ColoresDeUsuario values so other forms see them. The dialog closes with DialogResult.OK
' only after that layout's required fields pass their checks.
Imports Generic.Log
Imports Generic.Log.Client
Imports System.Windows.Forms
Imports Gui.Forms
Imports System.Text
Imports SolteVan.ComponentesDeServidor


Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.DataManager



''' <summary>
''' Per-user settings dialog. TORNERA selects which controls show at load and which
''' attributes Accept writes.
''' </summary>
Public Class FormValoresTrabajoUsuario
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    ''' <summary>
    ''' Inclusive bounds of the delegation ids that sQueryIdDelegaciones lists for the warehouse
    ''' combo. They are used nowhere else in this class.
    ''' </summary>
    Private Const ID_PRIMERA_DELEGACION_FISICA As Integer = 1
    Private Const ID_ULTIMA_DELEGACION_FISICA As Integer = 7

    ''' <summary>
    ''' InitializeComponent must run before SetResourceKeys, because SetResourceKeys assigns
    ''' resource keys to the designer-created controls and those controls must already exist.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        'Objeto con las Claves de Recursos
        Me.SetResourceKeys()

    End Sub

#Region "Evento Aceptar"

    ''' <summary>
    ''' Builds one of two layouts, depending on TORNERA, and fills the controls from stored
    ''' attributes with fallbacks for missing values.
    ''' </summary>
    Private Sub FormValoresTrabajoUsuario_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Entidades is assigned only in the non-TORNERA branch, where it fetches the connected
        ' user's delegations. In the other branch it stays unassigned until Finally clears it.
        Dim Entidades As Seguridad.Usuarios
        Try
            GroupBoxFuncionamiento.Text = "Datos predefinidos  "
            groupPresentacion.Text = "Presentación   "

            ' The colour swatch starts from the shared ColoresDeUsuario value, not from a fresh
            ' attribute read. Accept later reads the swatch's BackColor, so this label is the only
            ' carrier of the chosen colour.
            labelColorPanelIzq.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)

            Dim oCache As CacheBDCliente

            ' Non-TORNERA layout: it shows the delegation picker and the registration date, and
            ' hides the language, payment, warehouse, review text and most explorer options.
            If (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then

                comboDelegacion.Visible = True
                Me.WinlabelDelegacionTrabajo.Visible = True
                ComboBoxIdioma.Visible = False
                Me.WinlabelIdioma.Visible = False
                dtFechaTrabajoAltas.Visible = True
                Me.winLabelFechaTrabajoAltas.Visible = True
                ComboBoxTipoPago.Visible = False
                Me.winLabelModoPago.Visible = False
                Me.labelOrdenExplorador.Visible = False
                Me.comboBoxOrdenExplorador.Visible = False
                Me.CheckBoxMostrarConfirmacionArchivos.Visible = False
                Me.LabelMostrarConfirmaciónIncorporacionArchivos.Visible = False
                Me.WinLabelresena.Visible = False
                Me.TextBoxResena.Visible = False
                Me.LabelColumnasIncidencias.Visible = True
                ComboBoxColumnasIncidencias.Visible = True
                ComboBoxAlmacenes.Visible = False
                Me.labelAlmacen.Visible = False
                Me.LabelExpRecientes.Visible = False
                ComboBoxExpRecientes.Visible = False
                Me.labelUltimosMeses.Visible = False
                labelMeses.Visible = False
                ComboBoxMesesAtrasFechaExplorador.Visible = False
                ' The picker defaults to today with no time part. The stored date replaces it only
                ' when it differs from that value.
                dtFechaTrabajoAltas.Value = Now.ToShortDateString

                ' Example: if the stored date is today at 00:00, the compare gives 0 and today's
                ' default is kept. If it is any other day, the picker shows that stored day, also
                ' without a time part.
                If DateTime.Compare(ValoresTrabajoUsuario.FechaTrabajoAltas, Now.ToShortDateString) <> 0 Then
                    dtFechaTrabajoAltas.Value = ValoresTrabajoUsuario.FechaTrabajoAltas.ToShortDateString
                End If

                Dim dsUsuarios As New System.Data.DataSet
                Entidades = New Seguridad.Usuarios
                ' The dataset returned for the connected user must contain a
                ' "Usuario_Delegaciones" table with id_entidad_Delegacion and Nombre columns,
                ' because the binding below looks them up by name.
                dsUsuarios = Entidades.ObtenerDatosUsuario(EstadoDeUsuario.UsuarioConectado)


                Me.comboDelegacion.DataSource = dsUsuarios.Tables("Usuario_Delegaciones")
                Me.comboDelegacion.ValueMember = dsUsuarios.Tables("Usuario_Delegaciones").Columns("id_entidad_Delegacion").ColumnName
                Me.comboDelegacion.DisplayMember = dsUsuarios.Tables("Usuario_Delegaciones").Columns("Nombre").ColumnName

                'seteamos la delegacion predeterminada del usuario.
                Me.comboDelegacion.SelectedValue = EstadoDeUsuario.CodigoDelegacion

                oCache = New CacheBDCliente
                Dim valor As String = oCache.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                Dim valor1 As String = oCache.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                Dim valorIncidencias As String = oCache.DameValorDeAtributo("ColumnasIncidencias")
                Dim valorLineasGestionVisado As String = oCache.DameValorDeAtributo("LineasGestionVisado")
                ComboBoxColumnasIncidencias.Text = valorIncidencias
                ' In VB a Nothing string compares equal to "", so both a missing and an empty
                ' attribute fall back here. The integer 1 becomes the text "1" when assigned to
                ' the String.
                If valorLineasGestionVisado = "" Then
                    valorLineasGestionVisado = 1
                End If
                Me.comboboxLineasVisado.Text = valorLineasGestionVisado
                Dim valor2 As String = oCache.DameValorDeAtributo("VerExploraradorTortafenInicioAplicacion")
                ' Fixed height for this compact layout. The positions set below stack the
                ' remaining visible groups inside it.
                Me.Height = 360
                ' Only the exact text "1" checks these boxes. An empty, missing or other value
                ' leaves them unchecked.
                If valor = "1" Then
                    Me.checkBoxPedirDatosTecnicos.Checked = True
                Else
                    Me.checkBoxPedirDatosTecnicos.Checked = False
                End If
                If valor1 = "1" Then
                    Me.checkBoxPedirDatosEconomicos.Checked = True
                Else
                    Me.checkBoxPedirDatosEconomicos.Checked = False
                End If
                If valor2 = "1" Then
                    Me.CheckBoxVerExplorador.Checked = True
                Else
                    Me.CheckBoxVerExplorador.Checked = False
                End If
                'A partir de TORTAFEN 3
                Me.CheckBoxDescargaAdministracion.Visible = False
                Me.labelDescargaAdministracion.Visible = False
                ' After the structure-type and admin-download rows are hidden, the operating group
                ' shrinks to 110. The presentation group is placed 10 below it, and the button
                ' panel 8 below that. Example: if GroupBoxFuncionamiento.Top were 8, presentation
                ' would start at 128 and the buttons at 128 + 136 + 8 = 272.
                Me.GroupBoxFuncionamiento.Height = 110
                Me.LabelTipoEstructura.Visible = False
                Me.ComboTipoEstructura.Visible = False
                groupPresentacion.Top = GroupBoxFuncionamiento.Top + GroupBoxFuncionamiento.Height + 10
                groupPresentacion.Height = 136
                ' Hidden controls donate their positions. The incidence-columns row takes the
                ' language row's place, and the explorer checkbox takes the recent-files row's
                ' place.
                Me.LabelColumnasIncidencias.Top = Me.WinlabelIdioma.Top
                Me.ComboBoxColumnasIncidencias.Top = Me.WinlabelIdioma.Top

                Me.labelVerExplorador.Top = Me.LabelExpRecientes.Top
                Me.CheckBoxVerExplorador.Top = Me.LabelExpRecientes.Top

                Me.panelBotones.Top = groupPresentacion.Top + groupPresentacion.Height + 8
                'tortafen E
                Me.ComboBoxModoPresentacionTrabajos.Visible = False
                Me.labelPresentacionTrabajos.Visible = False
                'tortafen E
                Me.comboboxLineasVisado.Top = Me.ComboBoxColumnasIncidencias.Top
                Me.labellineasvisado.Top = Me.LabelColumnasIncidencias.Top
                Me.comboboxLineasVisado.Visible = True
                Me.labellineasvisado.Visible = True
            Else

                ' TORNERA layout: it shows the language, admin-download, explorer, review text and
                ' warehouse controls, and hides the delegation picker and the date.
                comboDelegacion.Visible = False
                Me.WinlabelDelegacionTrabajo.Visible = False
                Me.ComboBoxIdioma.Visible = True
                Me.WinlabelIdioma.Visible = True


                Me.CheckBoxDescargaAdministracion.Visible = True
                Me.labelDescargaAdministracion.Visible = True

                ' When the app setting "ActivarTraza" equals 0, the file-confirmation row is
                ' hidden and the technical-data row moves up into its slot.
                If Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 0 Then
                    Me.LabelMostrarConfirmaciónIncorporacionArchivos.Visible = False
                    Me.CheckBoxMostrarConfirmacionArchivos.Visible = False
                    Me.LabelPedirDatosTecnicos.Top = Me.LabelMostrarConfirmaciónIncorporacionArchivos.Top
                    Me.checkBoxPedirDatosTecnicos.Top = Me.CheckBoxMostrarConfirmacionArchivos.Top
                End If

                ' The payment-channel row is first shown and then hidden, so it ends up hidden.
                ' Its SelectedValue is still filled below and is still required on Accept.
                Me.ComboBoxTipoPago.Visible = True
                Me.winLabelModoPago.Visible = True
                Me.ComboBoxTipoPago.Visible = False
                Me.winLabelModoPago.Visible = False
                Me.labelUltimosMeses.Visible = True
                Me.labelMeses.Visible = True
                Me.ComboBoxMesesAtrasFechaExplorador.Visible = True
                Me.labelOrdenExplorador.Visible = True
                Me.comboBoxOrdenExplorador.Visible = True
                Me.dtFechaTrabajoAltas.Visible = False
                Me.winLabelFechaTrabajoAltas.Visible = False
                Me.WinLabelresena.Visible = True
                Me.TextBoxResena.Visible = True
                Me.ComboBoxAlmacenes.Visible = True
                Me.labelAlmacen.Visible = True
                Dim dsIdiomas As New System.Data.DataSet
                oCache = New CacheBDCliente


                ' Languages and the payment channels (in the current UI language, keyed by
                ' id_canal) are loaded into the same dataset. The warehouse table is added to it
                ' later, so the three combos share one DataSet.
                oCache.DameTabla(dsIdiomas, "Tipos_idiomas")

                oCache.DameTablaEnIdioma(dsIdiomas, "Tipos_canales_operaciones", "id_canal", ResourcesPool.ActualLanguage)

                Me.ComboBoxIdioma.DataSource = dsIdiomas.Tables("Tipos_idiomas")
                Me.ComboBoxIdioma.ValueMember = dsIdiomas.Tables("Tipos_idiomas").Columns("id_idioma").ColumnName
                Me.ComboBoxIdioma.DisplayMember = dsIdiomas.Tables("Tipos_idiomas").Columns("Nombre").ColumnName

                ' DataSet table lookup by name is case-insensitive when no other table differs
                ' only by case. This is why "TIPOS_Canales_Operaciones" finds the table loaded as
                ' "Tipos_canales_operaciones".
                Me.ComboBoxTipoPago.DataSource = dsIdiomas.Tables("TIPOS_Canales_Operaciones")
                Me.ComboBoxTipoPago.ValueMember = dsIdiomas.Tables("TIPOS_Canales_Operaciones").Columns("TIPOS_Canales_Operaciones.Id_canal").ColumnName
                Me.ComboBoxTipoPago.DisplayMember = dsIdiomas.Tables("TIPOS_Canales_Operaciones").Columns("Descripcion").ColumnName


                'obtenemos las configuraciones de los atributos para efectuar el resto de operaciones.
                Dim valor As String = oCache.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                Dim valor1 As String = oCache.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                Dim valor2 As String = oCache.DameValorDeAtributo("MostrarConfirmacionIncorporacionArchivos")
                Dim valor3 As String = oCache.DameValorDeAtributo("EnvioAdministracion")
                Dim valor4 As String = oCache.DameValorDeAtributo("DatosEconomicosResena")
                Dim valor5 As String = oCache.DameValorDeAtributo("VerExploraradorTortafenInicioAplicacion")
                Dim valorOrdenExplorador As String = oCache.DameValorDeAtributo("ExploraradorTortafenOrden")

                ' Only "1" checks the admin-download box. Any other value, including a missing
                ' one, unchecks it.
                If valor3 = "1" Then
                    Me.CheckBoxDescargaAdministracion.Checked = True
                Else
                    Me.CheckBoxDescargaAdministracion.Checked = False
                End If
                ' Three cases for each request flag. "1" checks the box. Nothing falls back to the
                ' app setting of the same name and checks the box only if that setting is 1;
                ' otherwise the box keeps its designer state. Any other stored text, including an
                ' empty string, unchecks it.
                If valor = "1" Then
                    Me.checkBoxPedirDatosTecnicos.Checked = True
                Else
                    If valor Is Nothing Then
                        If Configuration.ConfigurationSettings.AppSettings("IntroduccionDatosTecnicosNuevoDocumento") = 1 Then
                            Me.checkBoxPedirDatosTecnicos.Checked = True
                        End If
                    Else
                        Me.checkBoxPedirDatosTecnicos.Checked = False
                    End If
                End If
                If valor1 = "1" Then
                    Me.checkBoxPedirDatosEconomicos.Checked = True
                Else
                    If valor1 Is Nothing Then
                        If Configuration.ConfigurationSettings.AppSettings("IntroduccionDatosEconomicosNuevoDocumento") = 1 Then
                            Me.checkBoxPedirDatosEconomicos.Checked = True
                        End If
                    Else
                        Me.checkBoxPedirDatosEconomicos.Checked = False
                    End If
                End If
                ' Unlike the other flags, a missing confirmation setting counts as on. Only a
                ' stored value other than "1" unchecks the box.
                If valor2 = "1" OrElse valor2 Is Nothing Then
                    Me.CheckBoxMostrarConfirmacionArchivos.Checked = True
                Else
                    Me.CheckBoxMostrarConfirmacionArchivos.Checked = False

                End If


                If valor5 = "1" Then
                    Me.CheckBoxVerExplorador.Checked = True
                Else
                    Me.CheckBoxVerExplorador.Checked = False
                End If

                ' Only "0" or "1" are applied, converted to the combo index. Any other value
                ' leaves the combo's current selection unchanged.
                If valorOrdenExplorador = "0" Or valorOrdenExplorador = "1" Then
                    Me.comboBoxOrdenExplorador.SelectedIndex = valorOrdenExplorador
                End If


                Me.ComboBoxMesesAtrasFechaExplorador.Text = oCache.DameValorDeAtributo("ExploraradorMesesAtrasFecha")
                Me.labelColorPanelIzq.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)

                Dim valorComboIdioma As String = oCache.DameValorDeAtributo("IdiomaPredefinido")

                ' The stored language is used only when present and numeric. Otherwise the
                ' "IdiomaPredefinido" app setting decides the selection.
                If Not (valorComboIdioma Is Nothing) AndAlso IsNumeric(valorComboIdioma) Then
                    ComboBoxIdioma.SelectedValue = valorComboIdioma
                Else
                    ComboBoxIdioma.SelectedValue = Configuration.ConfigurationSettings.AppSettings("IdiomaPredefinido")
                End If


                Dim valorComboTipoPago As String = oCache.DameValorDeAtributo("CanalPagoPredefinido")

                ' A missing or non-numeric payment channel falls back to channel value 1.
                If Not (valorComboTipoPago Is Nothing) AndAlso IsNumeric(valorComboTipoPago) Then
                    ComboBoxTipoPago.SelectedValue = valorComboTipoPago
                Else
                    ComboBoxTipoPago.SelectedValue = 1
                End If


                Dim valorDatosEconomicosResena As String = oCache.DameValorDeAtributo("DatosEconomicosResena")

                ' A missing review value shows as empty text, so Accept later writes "" rather
                ' than leaving the attribute absent.
                If Not (valorDatosEconomicosResena Is Nothing) Then
                    Me.TextBoxResena.Text = valorDatosEconomicosResena
                Else
                    Me.TextBoxResena.Text = ""
                End If


                valor = oCache.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                valor1 = oCache.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                Dim valorIncidencias As String = oCache.DameValorDeAtributo("ColumnasIncidencias")
                Me.ComboBoxColumnasIncidencias.Text = valorIncidencias


                'Tortafen E-------------------------------------------
                oCache.DameTablaSelect(dsIdiomas, "TIPOS_DELEGACIONES_ALMACEN", sQueryIdDelegaciones())
                Me.ComboBoxAlmacenes.DataSource = dsIdiomas.Tables("TIPOS_DELEGACIONES_ALMACEN")
                Me.ComboBoxAlmacenes.ValueMember = dsIdiomas.Tables("TIPOS_DELEGACIONES_ALMACEN").Columns("id_entidad_Delegacion").ColumnName
                Me.ComboBoxAlmacenes.DisplayMember = dsIdiomas.Tables("TIPOS_DELEGACIONES_ALMACEN").Columns("codigo_delegacion").ColumnName
                Dim valorAlmacen As String = oCache.DameValorDeAtributo("Almacen")

                ' A missing warehouse attribute sets SelectedValue to Nothing. Accept then refuses
                ' to close until a warehouse is picked.
                If Not valorAlmacen Is Nothing Then
                    Me.ComboBoxAlmacenes.SelectedValue = valorAlmacen
                Else
                    Me.ComboBoxAlmacenes.SelectedValue = Nothing
                End If
                Me.ComboBoxExpRecientes.Text = oCache.DameValorDeAtributo("NumeroExpedientesRecientes")

                ' The economic-data row is hidden in this layout. Accept still writes the
                ' checkbox's state as loaded above.
                Me.checkBoxPedirDatosEconomicos.Visible = False
                Me.LabelPedirDatosEconomicos.Visible = False

                ' Only the exact value "0" shows "No". Anything else, including a missing
                ' attribute, shows "Si".
                If oCache.DameValorDeAtributo("SelloBackground") = "0" Then
                    Me.WinComboBoxSelloBackGround.Text = "No"
                Else
                    Me.WinComboBoxSelloBackGround.Text = "Si"
                End If


                Dim valorTipoEstructura As String = oCache.DameValorDeAtributo("TipoEstructura")
                ' A missing structure type selects index 0. Otherwise the stored text is converted
                ' to the index, so Accept's values 0, 1 and 2 map straight back.
                Me.ComboTipoEstructura.SelectedIndex = IIf(valorTipoEstructura Is Nothing, 0, valorTipoEstructura)
                'Tortafen E-------------------------------------------
                ComboBoxModoPresentacionTrabajos.SelectedIndex = IIf(oCache.DameValorDeAtributo("ModoPresentacionTrabajos") = "1", 0, 1)
            End If
            ' Both branches above create oCache, so it is set here in either layout. Only "1"
            ' checks each of the three explorer column boxes.
            Me.checkboxMunicipio.Checked = IIf(oCache.DameValorDeAtributo("ExploradorMostrarMunicipio") = "1", 1, 0)
            Me.CheckBoxTitulo.Checked = IIf(oCache.DameValorDeAtributo("ExploradorMostrarTitulo") = "1", 1, 0)
            Me.checkBoxPromotor.Checked = IIf(oCache.DameValorDeAtributo("ExploradorMostrarPromotor") = "1", 1, 0)

            ' Colons are stripped from the checkbox captions and the warehouse label, and the
            ' recent-files label gets a suffix. This runs after the layout code, so the changes
            ' apply to whatever text the controls hold at that point.
            Me.checkboxMunicipio.Text = Me.checkboxMunicipio.Text.Replace(":", "")
            Me.CheckBoxTitulo.Text = Me.CheckBoxTitulo.Text.Replace(":", "")
            Me.checkBoxPromotor.Text = Me.checkBoxPromotor.Text.Replace(":", "")

            Me.buttonColorPanelIzq.Text = "..."
            Me.labelAlmacen.Text = Me.labelAlmacen.Text.Replace(":", "")

            Me.LabelExpRecientes.Text = Me.LabelExpRecientes.Text & " en pantalla de inicio"
        Catch oExcepcionLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcionLog.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Entidades = Nothing
        End Try
    End Sub


    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Dim Entidades As CacheBDCliente
        Dim entDatos As System.Data.DataSet
        Try
            ' Attributes are written in two stages. First, the fields common to each layout are
            ' written without any check. Then the layout-specific checks below run. A failed check
            ' keeps the dialog open, but the first stage's attributes and the shared
            ' ColoresDeUsuario values have already been updated.
            Entidades = New CacheBDCliente
            Me.Cursor = Cursors.WaitCursor
            Dim colorString As String

            ' The TORNERA layout writes through the shared Utilidades helper and uses colour keys
            ' with a TORNERA suffix. The other layout writes through the CacheBDCliente instance
            ' and uses the plain colour keys.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("EnvioAdministracion", IIf(Me.CheckBoxDescargaAdministracion.Checked = True, "1", "0"))
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento", IIf(Me.checkBoxPedirDatosTecnicos.Checked = True, "1", "0"))
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento", IIf(Me.checkBoxPedirDatosEconomicos.Checked = True, "1", "0"))
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("MostrarConfirmacionIncorporacionArchivos", IIf(Me.CheckBoxMostrarConfirmacionArchivos.Checked = True, "1", "0"))
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("VerExploraradorTortafenInicioAplicacion", IIf(Me.CheckBoxVerExplorador.Checked = True, "1", "0"))
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("DatosEconomicosResena", Me.TextBoxResena.Text)
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("ColumnasIncidencias", Me.ComboBoxColumnasIncidencias.Text)
                ' SelectedIndex is an integer and is written in its string form. For example,
                ' index 1 is stored as "1", which Load later maps back with its "0"/"1" check.
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("ExploraradorTortafenOrden", Me.comboBoxOrdenExplorador.SelectedIndex)

                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("ExploraradorMesesAtrasFecha", Me.ComboBoxMesesAtrasFechaExplorador.Text)

                ' The swatch colour is stored under three keys: left panel, round panel and
                ' progress bar. Each key is mirrored into ColoresDeUsuario right after it is
                ' written.
                colorString = Utilities.RGBToColorString(Me.labelColorPanelIzq.BackColor)
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("COLORPANELIZQUIERDATORNERA", colorString)
                ColoresDeUsuario.ColorPanelIzquierda = colorString
                'Para que obtenga el nuevo valor cuando accede por intermdio de otros formularios y obtiene las propiedades desde constantes
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("COLORPANELREDONDOTORNERA", colorString)
                ColoresDeUsuario.ColorPanelRedondo = colorString

                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("COLORPROGRESSBAR", colorString)
                ColoresDeUsuario.ColorProgressBar = colorString

                ' The border colour depends on the chosen colour. If it is not the reset default,
                ' the border is derived from it with SumaColor and an offset of -20. If it is the
                ' default, a fixed border string is used instead.
                If Not Me.labelColorPanelIzq.BackColor.Equals(Utilities.ColorStringToRGB("121,148,172")) Then
                    colorString = Utilities.RGBToColorString(Utilities.SumaColor(Me.labelColorPanelIzq.BackColor, -20))
                Else
                    colorString = "121, 147, 169"
                End If
                'Para que obtenga el nuevo valor cuando accede por intermdio de otros formularios y obtiene las propiedades desde constantes
                ColoresDeUsuario.ColorPanelRedondoBorde = colorString
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("COLORBORDERPANELTORNERA", colorString)

                If Me.WinComboBoxSelloBackGround.Text.ToLower = "si" Then
                    SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("SelloBackground", "1")
                Else
                    SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("SelloBackground", "0")
                End If
                ' Only indices 0 to 2 are written, as "0", "1" or "2". With no selection (-1),
                ' nothing is written and the stored structure type stays as it was.
                Select Case Me.ComboTipoEstructura.SelectedIndex
                    Case 0 'guiada
                        SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("TipoEstructura", CStr(0))
                    Case 1 'no guiada
                        SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("TipoEstructura", CStr(1))
                    Case 2 'Preguntar en cada trabajo
                        SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("TipoEstructura", CStr(2))
                End Select

                ' "1" is stored only when the combo's text, in upper case, equals "EN FLOTANTE".
                ' Any other text stores "0".
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("ModoPresentacionTrabajos", IIf(Me.ComboBoxModoPresentacionTrabajos.Text.ToUpper = "EN FLOTANTE", "1", "0"))
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("ExploradorMostrarTitulo", IIf(Me.CheckBoxTitulo.Checked = True, "1", "0"))
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("ExploradorMostrarMunicipio", IIf(Me.checkboxMunicipio.Checked = True, "1", "0"))
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("ExploradorMostrarPromotor", IIf(Me.checkBoxPromotor.Checked = True, "1", "0"))
                ' The value just written is read back into ValoresTrabajoUsuario, so the current
                ' session uses the new presentation mode without a restart.
                ValoresTrabajoUsuario.TrabajosEnVentanaModal = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("ModoPresentacionTrabajos")
            Else
                'Tortafen 3
                Entidades.ActualizaValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento", IIf(Me.checkBoxPedirDatosTecnicos.Checked = True, "1", "0"))
                Entidades.ActualizaValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento", IIf(Me.checkBoxPedirDatosEconomicos.Checked = True, "1", "0"))
                Entidades.ActualizaValorDeAtributo("ColumnasIncidencias", Me.ComboBoxColumnasIncidencias.Text)
                Entidades.ActualizaValorDeAtributo("VerExploraradorTortafenInicioAplicacion", IIf(Me.CheckBoxVerExplorador.Checked = True, "1", "0"))

                'Actualizamos el valor del color de cada usuario 
                colorString = Utilities.RGBToColorString(Me.labelColorPanelIzq.BackColor)
                Entidades.ActualizaValorDeAtributo("COLORPANELIZQUIERDA", colorString)
                ColoresDeUsuario.ColorPanelIzquierda = colorString

                Entidades.ActualizaValorDeAtributo("COLORPANELREDONDO", colorString)
                ColoresDeUsuario.ColorPanelRedondo = colorString
                Entidades.ActualizaValorDeAtributo("COLORPROGRESSBAR", colorString)
                ColoresDeUsuario.ColorProgressBar = colorString

                If Not Me.labelColorPanelIzq.BackColor.Equals(Utilities.ColorStringToRGB("121,148,172")) Then
                    colorString = Utilities.RGBToColorString(Utilities.SumaColor(Me.labelColorPanelIzq.BackColor, -20))
                Else
                    colorString = "121, 147, 169"
                End If
                'Para que obtenga el nuevo valor cuando accede por intermdio de otros formularios y obtiene las propiedades desde constantes
                ColoresDeUsuario.ColorPanelRedondoBorde = colorString

                Entidades.ActualizaValorDeAtributo("COLORPANELBORDE", colorString)
                Entidades.ActualizaValorDeAtributo("ExploradorMostrarTitulo", IIf(Me.CheckBoxTitulo.Checked = True, "1", "0"))
                Entidades.ActualizaValorDeAtributo("ExploradorMostrarMunicipio", IIf(Me.checkboxMunicipio.Checked = True, "1", "0"))
                Entidades.ActualizaValorDeAtributo("ExploradorMostrarPromotor", IIf(Me.checkBoxPromotor.Checked = True, "1", "0"))
                Entidades.ActualizaValorDeAtributo("LineasGestionVisado", Me.comboboxLineasVisado.Text)

            End If


            ' Second stage: the checks and extra writes for each layout. DialogResult.OK and Close
            ' happen only on the paths that pass.
            If (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
                ' Rejects any date at or after the current moment. For example, if it is 10:30
                ' now, today at 00:00 passes, and tomorrow at 00:00 shows the message and returns
                ' focus to the picker.
                If DateTime.Compare(Me.dtFechaTrabajoAltas.Value, Now) >= 0 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFechaEntradaPosteriorFechaActual"))
                    Me.dtFechaTrabajoAltas.Focus()
                    Exit Sub
                End If

                ' The shared working date changes only after the date check has passed.
                ValoresTrabajoUsuario.FechaTrabajoAltas = Me.dtFechaTrabajoAltas.Value

                '<comentario fecha="26/07/2006" id_modificacion="001">Selección de la delegación de trabajo</comentario>
                If Me.comboDelegacion.Visible Then
                    ' With no delegation selected, a missing-data message appears and the dialog
                    ' stays open.
                    If Not comboDelegacion.SelectedValue Is Nothing Then
                        entDatos = New System.Data.DataSet
                        ' CodigoDelegacion is updated first and then used to look up the
                        ' delegation's code. If no row matches, DelegacionCodigo keeps its
                        ' previous value while CodigoDelegacion already holds the new id.
                        EstadoDeUsuario.CodigoDelegacion = CType(comboDelegacion.SelectedValue, Integer)

                        Entidades.DameTabla(entDatos, "Datos_Entidades_Colegios_Delegaciones", "id_entidad_delegacion=" & EstadoDeUsuario.CodigoDelegacion & "")
                        If entDatos.Tables(0).Rows.Count > 0 Then
                            EstadoDeUsuario.DelegacionCodigo = entDatos.Tables(0).Rows(0)("Codigo_Delegacion")
                        End If
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFaltanDatos"))
                    End If
                Else
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()

                End If

            Else


                If Me.ComboBoxIdioma.Visible Then
                    ' All three combos must have a value, even the hidden payment combo. These
                    ' four attributes are written only after this check, unlike those in the first
                    ' stage.
                    If ((Not (Me.ComboBoxIdioma.SelectedValue Is Nothing)) And (Not (Me.ComboBoxTipoPago.SelectedValue) Is Nothing) And (Not (Me.ComboBoxAlmacenes.SelectedValue) Is Nothing)) Then


                        SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("IdiomaPredefinido", Me.ComboBoxIdioma.SelectedValue)

                        SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("CanalPagoPredefinido", Me.ComboBoxTipoPago.SelectedValue)
                        SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("Almacen", Me.ComboBoxAlmacenes.SelectedValue)

                        SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("NumeroExpedientesRecientes", Me.ComboBoxExpRecientes.Text)
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFaltanDatos"))
                    End If
                Else

                    ' This path is reached when the language combo is hidden. It closes without
                    ' writing the language, payment, warehouse or recent-files attributes.
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If

            End If
        Catch oExcepcionLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcionLog.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Finally also runs after the Exit Sub in the date check, so the wait cursor is always
            ' reset.
            Entidades = Nothing
            entDatos = Nothing
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "Evento Cancelar"


    'Cancelar-----------------------------------
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Closes without writing anything and without setting DialogResult. Attributes are
            ' written only by Accept.
            Me.Close()
        Catch oExcepcionLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcionLog.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Hides the base method with the same signature. It forwards the call to the base and reports
    ''' any error the same way as the handlers.
    ''' </summary>
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch oExcepcionLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcionLog.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to the base ChangeColor, with the same error reporting as ChangeLanguage.
    ''' </summary>
    Public Overloads Sub ChangeColor()
        Try
            MyBase.ChangeColor()
        Catch oExcepcionLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcionLog.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the form and its controls to resource keys, which the base form uses for localized
    ''' captions. Many controls share the "TextVacio" key. It is called from the constructor after
    ''' InitializeComponent.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextValoresTrabajoUsuario"
        Me.winLabelFechaTrabajoAltas.ResourceKeyForText = "TextFechaTrabajoAltas"
        Me.WinlabelDelegacionTrabajo.ResourceKeyForText = "TextDelegacionTrabajo"
        Me.WinlabelIdioma.ResourceKeyForText = "TextIdiomaPredefinido"
        Me.buttonAceptar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
        Me.LabelPedirDatosTecnicos.ResourceKeyForText = "TextIntroducirDatosTecnicosNuevoDocumento"
        Me.LabelPedirDatosEconomicos.ResourceKeyForText = "TextIntroducirDatosEconomicosNuevoDocumento"
        Me.LabelPedirDatosTecnicos.ResourceKeyForText = "TextIntroducirDatosTecnicosNuevoDocumento"
        Me.labelSelloBackGround.ResourceKeyForText = "TextSelloBackground"
        Me.WinLabelresena.ResourceKeyForText = "TextColumnResena"
        Me.LabelColumnasIncidencias.ResourceKeyForText = "TextColumnasIncidencias"


        Me.checkBoxPedirDatosEconomicos.ResourceKeyForText = "TextVacio"
        Me.checkBoxPedirDatosTecnicos.ResourceKeyForText = "TextVacio"

        Me.winLabelModoPago.ResourceKeyForText = "TextColumnId_Pago"

        Me.labelAlmacen.ResourceKeyForText = "TextAlmacenDocumentacionFisica"
        Me.LabelExpRecientes.ResourceKeyForText = "TextUltimosDocumentos"

        Me.CheckBoxVerExplorador.ResourceKeyForText = "TextVacio"
        Me.labelVerExplorador.ResourceKeyForText = "TextVerExploradorTortafenInicioAplicacion"
        Me.labelOrdenExplorador.ResourceKeyForText = "TextLabelOrdenarExploradorTortafenPor"
        Me.labelColorPanelIzq.ResourceKeyForText = "TextVacio"
        Me.labelColor.ResourceKeyForText = "TextColorTortafen"
        Me.buttonColorPanelIzq.ResourceKeyForText = "TextVacio"
        Me.buttonValoresIniciales.ResourceKeyForText = "TextColorRestaurarColoresIniciales"


        Me.labelUltimosMeses.ResourceKeyForText = "TextExploradorExpedientesUltimosMeses"
        Me.labelMeses.ResourceKeyForText = "TextMeses"

        Me.CheckBoxDescargaAdministracion.ResourceKeyForText = "TextVacio"
        Me.labelDescargaAdministracion.ResourceKeyForText = "TextOpcionEnvioAdministracion"
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.ResourceKeyForText = "TextLabelMostrarpantallaConfirmacionIncorporacionArchivos"
        Me.CheckBoxMostrarConfirmacionArchivos.ResourceKeyForText = "TextVacio"
        Me.LabelTipoEstructura.ResourceKeyForText = "TextEstructuraDocumentalModalidadPresentacion"
        Me.labelPresentacionTrabajos.ResourceKeyForText = "TextModopresentacionVentanaTrabajos"
        Me.GroupBoxFuncionamiento.ResourceKeyForText = "TextVacio"
        Me.groupPresentacion.ResourceKeyForText = "TextVacio"

        Me.CheckBoxTitulo.ResourceKeyForText = "TextTitulo"
        Me.checkboxMunicipio.ResourceKeyForText = "TextMunicipio"
        Me.checkBoxPromotor.ResourceKeyForText = "TextPromotor"
        Me.LabelAnexarCodigoExpediente.ResourceKeyForText = "TextMostrarEnCodigoExploradorExpedientes"
        Me.labellineasvisado.ResourceKeyForText = "TextLineasEnGestionVisado"
    End Sub

    ''' <summary>
    ''' Opens the full colour picker starting at the swatch's current colour. Only OK updates the
    ''' swatch, and nothing is stored until Accept reads the swatch's BackColor. The dialog is
    ''' disposed in Finally on every path.
    ''' </summary>
    Private Sub buttonColorPanelIzq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonColorPanelIzq.Click
        Dim colorDialog As New ColorDialog
        Try
            colorDialog.FullOpen = True
            colorDialog.Color = Me.labelColorPanelIzq.BackColor
            If colorDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Me.labelColorPanelIzq.BackColor = colorDialog.Color
            End If
        Catch oExcepcionLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcionLog.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            colorDialog.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' In either layout, this resets the swatch and three shared ColoresDeUsuario values to the
    ''' default string right away, before Accept. The border value is left untouched, and no
    ''' attribute is written until Accept.
    ''' </summary>
    Private Sub buttonValoresIniciales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonValoresIniciales.Click
        Try
            If (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
                Me.labelColorPanelIzq.BackColor = Utilities.ColorStringToRGB("121,148,172")
                ColoresDeUsuario.ColorPanelIzquierda = "121,148,172"
                ColoresDeUsuario.ColorPanelRedondo = "121,148,172"
                'Para que obtenga el nuevo valor cuando accede por intermdio de otros formularios y obtiene las propiedades desde constantes
                ColoresDeUsuario.ColorProgressBar = "121,148,172"
            Else
                Me.labelColorPanelIzq.BackColor = Utilities.ColorStringToRGB("121,148,172")
                ColoresDeUsuario.ColorPanelIzquierda = "121,148,172"
                ColoresDeUsuario.ColorPanelRedondo = "121,148,172"
                'Para que obtenga el nuevo valor cuando accede por intermdio de otros formularios y obtiene las propiedades desde constantes
                ColoresDeUsuario.ColorProgressBar = "121,148,172"
            End If

        Catch oExcepcionLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcionLog.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Builds the SQL text for the warehouse list. With the constants 1 and 7, the WHERE clause
    ''' reads "id_entidad_delegacion &gt;=1 And id_entidad_delegacion&lt;= 7", which is an inclusive
    ''' range.
    ''' </summary>
    Private Function sQueryIdDelegaciones() As String
        Dim sb As StringBuilder
        Try
            sb = New StringBuilder(168)
            sb.Append("Select id_entidad_delegacion, codigo_delegacion  ")
            sb.Append(" FROM  datos_entidades_colegios_delegaciones ")
            sb.Append(" WHERE ")
            sb.Append(" id_entidad_delegacion >=" & ID_PRIMERA_DELEGACION_FISICA & " And id_entidad_delegacion<= " & ID_ULTIMA_DELEGACION_FISICA)

            Return sb.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    Private Sub buttonAceptar_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles buttonAceptar.DragDrop

    End Sub
End Class
