' Fills a technical-data form for a new calculation from the dataset m_dSetDatosTecnicos, shows or
' hides groups and fields by calculation type and by whether the work needs surfaces, and
' validates required fields before accepting. RellenarControles is the main path: it reads the
' first rows of the document tables, sets m_iTipoCalculo on the branch without complexity or fixed
' price, shifts the lower containers up by the height of any hidden surfaces group, and sets the
' edition modes. ComprobarCamposObligatoriosDatosTecnicos later reads m_iTipoCalculo and those
' edition modes. Original Y positions stored by InicializarEmplazamientos are what
' CargarEmplazamientosOriginales restores. Outside the tooltip methods, unexpected exceptions are
' logged remotely and rethrown as LogSavedException, while a LogSavedException passes through
' without being logged again.
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.InformesEImpresion
Imports System.Drawing
Imports System.Windows.Forms
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.Avisos
Imports System.Web.Services
Imports SolteVan.EvlaRex.Arquitectos
Imports System.Xml

Partial Public Class FormDatosTecnicosNuevoCalculo2016Code

#Region "Declaraciones y Constantes"

#End Region

#Region "Aceptar/Cancelar"
    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first group that fails. Each failure shows
    ''' a message and moves focus, and True is returned only when all checks pass.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosDatosTecnicos() As Boolean
        Try
            Dim Ok As Boolean
            Ok = True


            ' For Edificacion_Variable, an empty text and a value of 0 both count as missing, so
            ' "0" in edificabilidad is rejected just like a blank. AndAlso keeps the field tests
            ' from running for other calculation types.
            If Ok And (m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable _
            Or m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable) _
            AndAlso (m_oFrm.TextBoxEdificabilidad.Text = "" Or m_oFrm.TextBoxEdificabilidad.DecimalNumber = 0 _
           Or (m_oFrm.TextboxSuperficiebruta.Text = "" Or m_oFrm.TextboxSuperficiebruta.DecimalNumber = 0) Or m_oFrm.ComboBoxUsocaracteristico.SelectedValue Is Nothing) Then

                Ok = False

                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                ' Several Focus calls can run in turn, and the last one wins. If the use is
                ' unselected and edificabilidad is 0, focus ends on TextBoxEdificabilidad because
                ' its call comes later. If superficie bruta is also blank, focus ends there
                ' instead.
                If m_oFrm.ComboBoxUsocaracteristico.SelectedValue Is Nothing Then
                    m_oFrm.ComboBoxUsocaracteristico.Focus()
                End If

                If (m_oFrm.TextBoxEdificabilidad.Text = "" Or m_oFrm.TextBoxEdificabilidad.DecimalNumber = 0) Then
                    m_oFrm.TextBoxEdificabilidad.Focus()
                End If

                If (m_oFrm.TextboxSuperficiebruta.Text = "" Or m_oFrm.TextboxSuperficiebruta.DecimalNumber = 0) Then
                    m_oFrm.TextboxSuperficiebruta.Focus()
                End If
            End If

            ' Demolition calculations require a non-zero volume. This check is skipped if the
            ' building check above already failed.
            If Ok And m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Derrubo Then
                If (m_oFrm.textboxVolumenDemolicion.Text = "" Or m_oFrm.textboxVolumenDemolicion.DecimalNumber = 0) Then
                    Ok = False

                    WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))

                    If (m_oFrm.textboxVolumenDemolicion.Text = "" Or m_oFrm.textboxVolumenDemolicion.DecimalNumber = 0) Then
                        m_oFrm.textboxVolumenDemolicion.Focus()
                    End If
                End If
            End If

            ' NotMandatory is the mode RellenarControles gives these fields when they must be
            ' filled, and None when they are optional. So this test means the number of dwellings
            ' is required but blank. Because of the ElseIf, PEM is checked only when this first
            ' condition is false.
            If Ok And m_oFrm.txtNumeroViviendas.CurrentEditionMode = EditionModes.NotMandatory And m_oFrm.txtNumeroViviendas.Text.Trim = "" Then
                Ok = False

                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageIntroducirNumeroViviendas"))
                m_oFrm.txtNumeroViviendas.Focus()

                Return Ok

            ElseIf m_oFrm.txtPEM.CurrentEditionMode = EditionModes.NotMandatory And m_oFrm.txtPEM.Text.Trim = "" Then
                Ok = False

                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageIntroducirPEM"))
                m_oFrm.txtPEM.Focus()

                Return Ok
            End If

            Return Ok

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Validates the price part: txtPrecioFinal when the price is fixed, txtCdvFinal otherwise. It
    ''' then checks the increase reason and the demolition volume, stopping at the first failure.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosCalculoComplejidad() As Boolean
        Dim Ok As Boolean
        Ok = True
        Try
            'Comprobamos que esté definido el precio
            If Ok And m_bPrecioFijo Then
                If Ok And m_oFrm.txtPrecioFinal.Text = "" Then
                    Ok = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    m_oFrm.txtCdvFinal.Focus()
                End If
            Else
                If Ok And m_oFrm.txtCdvFinal.Text = "" Then
                    Ok = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    m_oFrm.txtCdvFinal.Focus()
                End If
            End If


            'Esta en modo alta y esta sin rellenar el motivo del incremento
            If Ok And m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.NotMandatory AndAlso m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                Ok = False
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                m_oFrm.comboMotivo.Focus()
            End If

            'Comprobamos la consistencia para O.C. de demoliciones

            If Ok And (m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Derrubo And (m_oFrm.textboxVolumenDemolicion.Text = "")) Then
                Ok = False
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                m_oFrm.textboxVolumenDemolicion.Focus()
            End If

            If Ok Then
                ' En este caso ya estamos seguros de que estan todos los DATOS INTRODUCIDOS

            End If

            Return Ok

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

#End Region

#Region "Cargar Combo"

    ''' <summary>
    ''' Binds a combo to a table in the dataset. Display and value members are resolved through the
    ''' table's columns, so a column name that does not exist yields Nothing and ends in a logged
    ''' LogSavedException. A selection is applied only when SelectedValue is passed.
    ''' </summary>
    Private Sub CargarCombo(ByVal NameTable As String, _
                            ByVal NameColumnDisplayMember As String, _
                            ByVal NameColumnValueMember As String, _
                            ByRef Combo As WinComboBox, _
                            ByRef dSet As DataSet, _
                            Optional ByVal SelectedValue As String = Nothing)



        Try

            Combo.DataSource = dSet.Tables(NameTable)
            Combo.DisplayMember = (dSet.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName)
            Combo.ValueMember = dSet.Tables(NameTable).Columns(NameColumnValueMember).ColumnName

            ' Setting SelectedValue after binding lets the value match against ValueMember. A
            ' value that matches no row leaves the combo without a matching selection.
            If Not SelectedValue Is Nothing Then
                Combo.SelectedValue = SelectedValue
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Emplazamientos de componentes según se requieran determinados datos del trámite"

    ''' <summary>
    ''' Records the designer Y positions of six containers. This must run before any shift, or the
    ''' stored values will already include the displacement.
    ''' </summary>
    Private Sub InicializarEmplazamientos()
        Try
            m_GroupBoxTiposModificacionesLocationYOriginal = m_oFrm.GroupBoxTiposModificaciones.Location.Y
            m_GroupBoxSuperficiesLocationYOriginal = m_oFrm.groupboxsuperficies.Location.Y
            m_GroupBoxDatosTecnicosLocationYOriginal = m_oFrm.groupDatos.Location.Y
            m_GroupBoxComplejidadLocationYOriginal = m_oFrm.GroupBoxComplejidad.Location.Y
            m_PanelBotonesLocationYOriginal = m_oFrm.panelBotones.Location.Y
            m_PanelFinalizarLocationYOriginal = m_oFrm.PanelFinalizar.Location.Y

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Puts the four lower containers back at their stored Y, leaving X untouched. This undoes any
    ''' number of earlier calls to ModificarEmplazamientosOriginales.
    ''' </summary>
    Private Sub CargarEmplazamientosOriginales()
        Try
            m_oFrm.groupDatos.Location = New Point(m_oFrm.groupDatos.Location.X, m_GroupBoxDatosTecnicosLocationYOriginal)
            m_oFrm.GroupBoxComplejidad.Location = New Point(m_oFrm.GroupBoxComplejidad.Location.X, m_GroupBoxComplejidadLocationYOriginal)
            m_oFrm.panelBotones.Location = New Point(m_oFrm.panelBotones.Location.X, m_PanelBotonesLocationYOriginal)
            m_oFrm.PanelFinalizar.Location = New Point(m_oFrm.PanelFinalizar.Location.X, m_PanelFinalizarLocationYOriginal)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Moves the four containers below the surfaces group up by idesplazamiento pixels, measured
    ''' from their current positions. Shifts therefore add up: two calls with 150 move them 300. A
    ''' value of 0 leaves them in place.
    ''' </summary>
    Private Sub ModificarEmplazamientosOriginales(ByVal idesplazamiento As Integer)
        Try
            m_oFrm.groupDatos.Location = New Point(m_oFrm.groupDatos.Location.X, m_oFrm.groupDatos.Location.Y - idesplazamiento)
            m_oFrm.GroupBoxComplejidad.Location = New Point(m_oFrm.GroupBoxComplejidad.Location.X, m_oFrm.GroupBoxComplejidad.Location.Y - idesplazamiento)
            m_oFrm.panelBotones.Location = New Point(m_oFrm.panelBotones.Location.X, m_oFrm.panelBotones.Location.Y - idesplazamiento)
            m_oFrm.PanelFinalizar.Location = New Point(m_oFrm.PanelFinalizar.Location.X, m_oFrm.PanelFinalizar.Location.Y - idesplazamiento)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Tooltips"

    ''' <summary>
    ''' Any failure here is swallowed without logging, so a missing resource or control only leaves
    ''' tooltips unset. AutoPopDelay is in milliseconds, so each tip stays up for 30 seconds.
    ''' </summary>
    Private Sub ConfigurarToolTip()
        Try


            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.CheckBoxModificacions, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipModificacionesDocumentacionVisada")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.CheckBoxNuevoDocumento, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipNovoDocumento")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.rbtModificacionesSustanciales, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosSubstanciales")))
            m_oFrm.ToolTipUsos.AutoPopDelay = 30000
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.picIconoAyuda, ResourcesPool.GetString("TextAyudasuperficies"))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.WinLinkLabelEliminarLinea, ResourcesPool.GetString("TextExplicacionEliminarLineaGrid"))

            m_oFrm.ToolTipUsos.AutoPopDelay = 30000

            m_oFrm.ToolTipUsos.Active = True

        Catch ex As Exception
            ' No se ha podido cargar el Tooltip
        End Try
    End Sub

    ''' <summary>
    ''' Turns the shared tooltip back on with the same 30-second display time. Errors are ignored as
    ''' in ConfigurarToolTip.
    ''' </summary>
    Friend Sub ReactivarToolTip()
        Try
            m_oFrm.ToolTipUsos.Active = True
            m_oFrm.ToolTipUsos.AutoPopDelay = 30000
        Catch ex As Exception
            'Error con el ToolTip
        End Try
    End Sub

#End Region

#Region "Help"

    Friend Sub picHelp_Click()
        Try

            ' Reads the base address from the application settings. If the key is missing, the
            ' value is Nothing and the concatenation below yields just "2".
            Dim sUrlBase As String = System.Configuration.ConfigurationSettings.AppSettings.Get("UrlTramitacionTraballos")
            Dim iView As Integer = 2

            ' The view number is appended as text. A base ending in "view=" gives "view=2".
            Dim sUrl As String = sUrlBase & iView

            IOUtils.StartFile(sUrl)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region "Carga de Datos Existentes del trámite"

    ''' <summary>
    ''' Fills the form from the first rows of the document tables and picks which groups are
    ''' visible. It then closes the vertical gap left by a hidden surfaces group and sets which
    ''' fields are required. Shifts are relative to current positions, so a second call without
    ''' CargarEmplazamientosOriginales moves the containers again.
    ''' </summary>
    Private Sub RellenarControles()
        Dim idesplazamiento As Integer
        Try
            ' Aligns the non-building data group with the surfaces group and gives both groups the
            ' width of the characteristics group, so either can take the same slot.
            m_oFrm.GroupBoxDatosNoEdificacion.Left = m_oFrm.groupboxsuperficies.Left
            m_oFrm.groupboxsuperficies.Width = m_oFrm.groupBoxCaracteristicas.Width
            m_oFrm.GroupBoxDatosNoEdificacion.Width = m_oFrm.groupBoxCaracteristicas.Width

            'Averiguamos si el trabajo requiere superficies
            Dim bTrabajoSuperficies As Boolean = bTrabajoRequiereSuperficies()
            'Comprobamos si es un cambio de datos tecnicos en trámite existente, rellenamos los datos de la comunicación
            If (Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) Is Nothing) AndAlso (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0) Then

                ' The substantial-changes group is shown only when the first modifications row has
                ' Modificaciones = 1. A missing or empty table hides it.
                If CType(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Modificaciones"), Integer) = 1 Then
                    OcultarMostrarGroupBoxSustancial(True)
                Else
                    OcultarMostrarGroupBoxSustancial(False)
                End If
            Else
                OcultarMostrarGroupBoxSustancial(False)

            End If

            ' TABLA_DOCUMENTO must have at least one row. Otherwise this line and the combo
            ' assignments below throw, and the error ends as a logged LogSavedException.
            m_oFrm.GroupBoxTiposModificaciones.text = ResourcesPool.GetString("TextTipoDocumentoReg") + ":   " & m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("titulo")

            m_oFrm.comboTipoTramite.SelectedValue = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("id_visado_tramite")
            m_oFrm.comboTipoTramiteMunicipal.SelectedValue = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("id_tipo_autorizacion_municipal")
            m_oFrm.comboboxTipoGrupoObra.SelectedValue = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("id_tipo_grupo_obra")
            m_oFrm.ComboFaseDocumentacion.SelectedValue = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO).Rows(0).Item("id_tipo_fase")

            RellenarCheckBoxTiposDocumentoModificaciones()
            RellenarCheckBoxDocumentacionTecnicaInstPreviamenteVisada()

            'Segun el tipo de datos tecnicos
            If bTieneComplejidadOPrecioFijo() Then
                If bTrabajoSuperficies = False Then
                    ' The shift is the distance from the surfaces group down to groupDatos. For
                    ' example, with surfaces at Y 250 and groupDatos at 400, the shift is 150,
                    ' which moves groupDatos up to 250.
                    idesplazamiento += m_oFrm.groupDatos.Location.Y - m_oFrm.groupboxsuperficies.Location.Y
                    m_oFrm.groupboxsuperficies.Visible = False
                Else
                    m_oFrm.groupboxsuperficies.Visible = True
                End If

                m_oFrm.GroupBoxDatosNoEdificacion.Visible = False

            Else
                ' On this branch the calculation type is resolved first. Visibility and field
                ' values both depend on it, and the validation methods use it later.
                m_iTipoCalculo = bObtenerTipoCalculo()


                MostrarOcultarControlesSegunTipoCalculo(m_iTipoCalculo)
                RellenarControlesNoEdificacion(m_iTipoCalculo)
                idesplazamiento = 0

                ' Edificacion_Variable without surfaces closes the gap.
                ' MostrarOcultarControlesSegunTipoCalculo has already hidden the surfaces group in
                ' this case, because bTrabajoRequiereSuperficies is False.
                If m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable Then
                    If bTrabajoSuperficies = False Then
                        idesplazamiento += m_oFrm.groupDatos.Location.Y - m_oFrm.groupboxsuperficies.Location.Y
                    End If


                ElseIf m_iTipoCalculo > 1 Then
                    If bTrabajoSuperficies = False Then
                        m_oFrm.groupboxsuperficies.Visible = False
                    End If
                End If
            End If

            ' Applies the shift worked out above. It is 0 when the surfaces group keeps its slot.
            ModificarEmplazamientosOriginales(idesplazamiento)

            'Comprobar si es obligatorio especificar la tipología 
            m_bObligatorioEspecificarViviendas = bCompruebaEsObligatorioNumViviendasSegunTipologia(CInt(m_dSetDatosTecnicos.Tables("Expediente_Tipologia").Rows(0).Item(0)))
            m_bObligatorioEspecificarPEM = bCompruebaEsObligatorioPEMSegunTitulo(m_oFrm.IdTituloDocumento)


            ' When dwellings are required, the count becomes NotMandatory, which is the mode that
            ' ComprobarCamposObligatoriosDatosTecnicos treats as required and must be filled in.
            If m_bObligatorioEspecificarViviendas Then
                m_oFrm.txtNumeroViviendas.CurrentEditionMode = EditionModes.NotMandatory
                If ComponentesDeServidor.Constantes.TORNERA Then
                    m_oFrm.txtPEM.CurrentEditionMode = EditionModes.NotMandatory
                End If

            Else
                m_oFrm.txtNumeroViviendas.CurrentEditionMode = EditionModes.None
            End If

            'Segun sea una modificación sustancial se calcula
            If Not m_dSetDatosTecnicos Is Nothing AndAlso (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count) > 0 AndAlso CType(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Modificaciones"), Integer) = 1 _
                AndAlso CType(m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Afectan_Edificacion"), Integer) = 1 _
                AndAlso m_bObligatorioEspecificarViviendas Then
                m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.NotMandatory
            Else
                m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.None
            End If

            'Configurar si es obligatorio mostrar el campo PEM
            If Not m_bObligatorioEspecificarPEM Then
                m_oFrm.txtPEM.CurrentEditionMode = EditionModes.None

            Else
                m_oFrm.txtPEM.CurrentEditionMode = EditionModes.NotMandatory

            End If

            ' The help icon explains surfaces, so it follows the surfaces group's final
            ' visibility, which is read after every toggle above.
            m_oFrm.picIconoAyuda.Visible = m_oFrm.groupboxsuperficies.Visible

            m_oFrm.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Types of 0 or below change nothing, so the controls keep their earlier visibility. For
    ''' positive types, the non-building group shows for every type except Edificacion_Variable.
    ''' </summary>
    Private Sub MostrarOcultarControlesSegunTipoCalculo(ByVal iTipoCalculo As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos)
        Try
            If iTipoCalculo > 0 Then
                m_oFrm.GroupBoxDatosNoEdificacion.Visible = Not (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable)

                ' Surfaces show only for Edificacion_Variable, and only when the work needs
                ' surfaces.
                m_oFrm.groupboxsuperficies.Visible = bTrabajoRequiereSuperficies() And (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable)

                ' The demolition volume label and box appear only for Derrubo.
                m_oFrm.labelVolumenDemolicion.Visible = (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Derrubo)
                m_oFrm.textboxVolumenDemolicion.Visible = (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Derrubo)

                ' The surface, buildability and use fields appear only for Edificacion_Variable.
                m_oFrm.LabelSuperficieBruta.Visible = (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable) _
                                                      Or (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable)

                m_oFrm.labelEdificabilidad.Visible = (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable) _
                                                     Or (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable)

                m_oFrm.LabelUsoCararcteristico.Visible = (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable) _
                                                         Or (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable)

                m_oFrm.ComboBoxUsocaracteristico.Visible = (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable) _
                                                           Or (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable)

                m_oFrm.TextboxSuperficiebruta.Visible = (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable) _
                                                        Or (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable)

                m_oFrm.TextBoxEdificabilidad.Visible = (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable) _
                                                        Or (iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Parameter rows are read by position, not by key. For Derrubo, row 0 holds the volume. For
    ''' Edificacion_Variable, rows 0, 1 and 2 hold gross surface, buildability and use.
    ''' </summary>
    Private Sub RellenarControlesNoEdificacion(ByVal iTipoCalculo As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos)
        Try
            ' The row check only ensures one row exists. With one or two rows, Rows(1) or Rows(2)
            ' throws for Edificacion_Variable, which ends as a logged LogSavedException.
            If m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows.Count > 0 Then

                If iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Derrubo Then
                    m_oFrm.textboxVolumenDemolicion.Text = m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows(0).Item("valor")
                End If
                If iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable _
                Or iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable Then
                    m_oFrm.TextboxSuperficiebruta.Text = m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows(0).Item("valor")
                    m_oFrm.TextBoxEdificabilidad.Text = m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows(1).Item("valor")
                    m_oFrm.ComboBoxUsocaracteristico.SelectedValue = m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows(2).Item("valor")

                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads Requiere_Superficies from the first titles row, and a value of 1 means True.
    ''' </summary>
    Private Function bTrabajoRequiereSuperficies() As Boolean
        Try

            Try
                Return (CType(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Requiere_Superficies"), Integer) = 1)

            Catch ex As Exception
                Return True
            End Try


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


#End Region

End Class
