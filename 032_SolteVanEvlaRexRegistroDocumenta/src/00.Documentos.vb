' Drives a document registration form: it holds the form reference and the loaded document
' DataSet, reacts to title-combo and colleague-grid changes, and sets localized texts on the
' form's controls. Read-only properties pull values from row 0 of the DataSet's "Documento" table
' and fall back to defaults when nothing is loaded. The Friend flag m_bLanzarEvento gates the
' event handlers, and CambioComboTitulo clears it while it resets controls. ChangeLanguage
' rebuilds combos, the typology tree and tooltips only when the language changed or on the first
' load. Each member catches errors the same way: a LogSavedException is rethrown as is, while any
' other exception is first saved to the remote log and then replaced by a new LogSavedException,
' so each error is logged once.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources

Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Partial Public Class FormDocumentosCode

    ''' <summary>
    ''' Form whose controls every method here reads and writes; it must be set before any member
    ''' that touches it is called.
    ''' </summary>
    Private m_frm As FormDocumentos

    Private m_iIdDocumento As Integer
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' Loaded document data; the properties below read only row 0 of its "Documento" table.
    ''' </summary>
    Friend m_dSetDocumento As DataSet
    Private m_iIdTituloDocumento As Integer
    ''' <summary>
    ''' Language last used to fill the combos and tree; ChangeLanguage compares it with
    ''' ResourcesPool.ActualLanguage to decide whether to reload.
    ''' </summary>
    Private m_iCurrentLanguage As LanguagesClass.Languages
    ''' <summary>
    ''' False until ChangeLanguage has filled the language-dependent controls once; it then stays
    ''' True.
    ''' </summary>
    Private m_bLenguajeCargado As Boolean
    Friend m_bNuevoModeloTrabajos As Boolean

#Region "Eventos"
    ''' <summary>
    ''' When False, CambioComboTitulo and DataGridColegiadosDocumento_CurrentCellChanged do nothing.
    ''' </summary>
    Friend m_bLanzarEvento As Boolean

    Friend Sub CambioComboTitulo()

        Dim bLanzarEvento As Boolean
        Try
            ' The entry value is kept so the Finally block can restore it, even though the
            ' branches below set the flag to False.
            bLanzarEvento = m_bLanzarEvento
            If m_bLanzarEvento Then

                ' Reacts only to a real title change: a selected value of 0 or less, or one equal
                ' to the form's current title id (e.g. 7 when 7 is already set), leaves the
                ' attributes untouched.
                If m_frm.comboTitulo.SelectedValue IsNot Nothing AndAlso m_frm.comboTitulo.SelectedValue > 0 AndAlso m_frm.comboTitulo.SelectedValue <> m_frm.IdTituloDocumento Then
                    ' New attributes are initialised and filled before CambioTitulo receives the
                    ' new title id.
                    InicializaNuevosAtributos()
                    RellenarAtributos()
                    CambioTitulo(m_frm.comboTitulo.SelectedValue)

                    ' The flag is off while the two type checkboxes are unchecked and the
                    ' modification options are hidden; the delegation check comes last.
                    m_bLanzarEvento = False
                    m_frm.CheckBoxNuevoDocumento.Checked = False
                    m_frm.CheckBoxModificacions.Checked = False
                    OcultarCheckBoxesTipoModificaciones()
                    ComprobarMostrarDelegacionEntrega()
                End If

                ' With no title selected, the attributes are not rebuilt, but the same checkbox
                ' and delegation reset still runs.
                If m_frm.comboTitulo.SelectedValue Is Nothing Then
                    m_bLanzarEvento = False
                    m_frm.CheckBoxNuevoDocumento.Checked = False
                    m_frm.CheckBoxModificacions.Checked = False
                    OcultarCheckBoxesTipoModificaciones()
                    ComprobarMostrarDelegacionEntrega()

                End If

            End If
        Catch exSave As LogSavedException
            Throw exSave
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Restores the flag as it was on entry, whether the reset ran, did nothing or threw.
            m_bLanzarEvento = bLanzarEvento
        End Try

    End Sub


    Friend Sub DataGridColegiadosDocumento_CurrentCellChanged()

        Try
            Dim gridCellC As Syncfusion.Windows.Forms.Grid.GridCurrentCell
            gridCellC = Me.m_frm.dataGridColegiadosDocumento.CurrentCell
            ' The check runs only when events are enabled and the form uses the old works model.
            If m_bLanzarEvento Then

                'Nuevo CalculoTrabajos estamos inicializandolo mas adelante, en CargarColegiadosDocumento, ya que con este procedeiminto lo que hace es una llamada recursica
                If m_bNuevoModeloTrabajos = False Then


                    ' Only a cell in column 5 of a row after row 0 triggers the joint-signature
                    ' check, with that row index.
                    If gridCellC.RowIndex > 0 AndAlso gridCellC.ColIndex = 5 Then
                        CompruebaFirmaSolidariaSociedades(gridCellC.RowIndex)
                    End If

                End If

            End If

        Catch exSave As LogSavedException
            Throw exSave
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


#Region "Propiedades"
    Public Property IdExpediente() As Integer
        Get
            Return Me.m_iIdExpediente
        End Get
        Set(ByVal value As Integer)
            Me.m_iIdExpediente = value
        End Set
    End Property

    Public Property IdDocumento() As Integer
        Get
            Return Me.m_iIdDocumento
        End Get
        Set(ByVal value As Integer)
            Me.m_iIdDocumento = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the field as stored; nothing in this code assigns it, so it keeps the Integer
    ''' default of 0 unless set elsewhere in the class.
    ''' </summary>
    Friend ReadOnly Property IdTituloDocumento() As Integer
        Get
            Try
                Return Me.m_iIdTituloDocumento
            Catch exSave As LogSavedException
                Throw exSave
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Returns 0 when there is no DataSet, no "Documento" table or no row; otherwise returns the
    ''' "envio_completo" column of row 0 converted to Integer.
    ''' </summary>
    Friend ReadOnly Property EnvioCompleto() As Integer
        Get
            Try

                Dim iEnvioCompleto As Integer
                If m_dSetDocumento IsNot Nothing AndAlso _
                    m_dSetDocumento.Tables("Documento") IsNot Nothing AndAlso _
                    m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    iEnvioCompleto = CType(m_dSetDocumento.Tables("Documento").Rows(0).Item("envio_completo"), Integer)
                End If
                Return iEnvioCompleto

            Catch exSave As LogSavedException
                Throw exSave
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Same fallback as EnvioCompleto: 0 unless row 0 of "Documento" exists, then
    ''' "id_objeto_unico_workflow" converted to Integer.
    ''' </summary>
    Friend ReadOnly Property IdObjetoUnicoWorkflow() As Integer
        Get
            Try
                Dim iIdObjetoUnicoWorkflow As Integer
                If m_dSetDocumento IsNot Nothing AndAlso _
                    m_dSetDocumento.Tables("Documento") IsNot Nothing AndAlso _
                    m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    iIdObjetoUnicoWorkflow = CType(m_dSetDocumento.Tables("Documento").Rows(0).Item("id_objeto_unico_workflow"), Integer)
                End If
                Return iIdObjetoUnicoWorkflow

            Catch exSave As LogSavedException
                Throw exSave
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Converts "id_tratamiento_formato" to the format enum; when no row is loaded it returns
    ''' Nothing, which is the enum's zero value.
    ''' </summary>
    Friend ReadOnly Property TipoFormato() As ComponentesDeServidor.Constantes.TiposFormatos
        Get
            Try
                If m_dSetDocumento IsNot Nothing AndAlso _
                    m_dSetDocumento.Tables("Documento") IsNot Nothing AndAlso _
                    m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then

                    Return CType(m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tratamiento_formato"), ComponentesDeServidor.Constantes.TiposFormatos)

                Else
                    Return Nothing
                End If

            Catch exSave As LogSavedException
                Throw exSave
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Unlike the properties above, this one checks only the DataSet, not the table, before reading
    ''' "id_tipo_trabajo"; without a row it returns the enum's zero value.
    ''' </summary>
    Friend ReadOnly Property IdTipoTrabajo() As ComponentesDeServidor.Constantes.TiposTrabajos
        Get
            Try
                If Me.m_dSetDocumento IsNot Nothing AndAlso Me.m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    Return CType(Me.m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_trabajo"), ComponentesDeServidor.Constantes.TiposTrabajos)
                Else
                    Return Nothing
                End If
            Catch exSave As LogSavedException
                Throw exSave
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property


    ''' <summary>
    ''' With no loaded row, this falls back to the current user's delegation code, so a new document
    ''' reports the user's own delegation.
    ''' </summary>
    Friend ReadOnly Property IdDelegacionTramite() As Integer
        Get
            Try
                If Me.m_dSetDocumento IsNot Nothing AndAlso Me.m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                    Return CType(Me.m_dSetDocumento.Tables("Documento").Rows(0).Item("id_delegacion_Tramite"), Integer)
                Else
                    Return EstadoDeUsuario.CodigoDelegacion
                End If
            Catch exSave As LogSavedException
                Throw exSave
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

#End Region

   
#Region "Multilanguage"

    ''' <summary>
    ''' Links each control to the resource key for its text or image; several controls get
    ''' "TextVacio", and both type group boxes share "TextTipoDocumentoReg".
    ''' </summary>
    Friend Sub SetResourceKeys()

        Try

            Me.m_frm.ResourceKeyForText = "TextDoc"
            Me.m_frm.labelCaracteristicas.ResourceKeyForText = "TextCaracteristicas"
            Me.m_frm.labelCarpeta.ResourceKeyForText = "TextEntrega"
            Me.m_frm.labelColegiados.ResourceKeyForText = "TextColegiados"
            Me.m_frm.labelEncargantes.ResourceKeyForText = "TextEncargantes"
            Me.m_frm.labelExpediente.ResourceKeyForText = "TextCodigo"
            Me.m_frm.labelFechaEntrada.ResourceKeyForText = "TextFechaEntrada"
            Me.m_frm.labelFechaVisado.ResourceKeyForText = "TextFechaVisado"
            Me.m_frm.labelTipologia.ResourceKeyForText = "TextTipologia"
            Me.m_frm.labelTipoTramite.ResourceKeyForText = "TextTipoTramite"
            Me.m_frm.labelTitulo.ResourceKeyForText = "TextTitulo"
            Me.m_frm.labelTrabajoDe.ResourceKeyForText = "TextTrabajoDe"
            Me.m_frm.labelTratamiento.ResourceKeyForText = "TextTratamiento"
            Me.m_frm.groupBoxCaracteristicas.ResourceKeyForText = "TextCaracteristicas"
            Me.m_frm.GroupboxColegiadosEncargantes.ResourceKeyForText = "TextColegiadosEncargantes"
            Me.m_frm.labelObservaciones.ResourceKeyForText = "TextObservaciones"
            Me.m_frm.labelProcesos.ResourceKeyForText = "TextEstadoColegial"
            Me.m_frm.groupBoxSituacion.ResourceKeyForText = "TextSituacion"
            Me.m_frm.ButtonCancelar.ResourceKeyForText = "TextCancelar"
            Me.m_frm.ButtonGuardar.ResourceKeyForText = "TextAceptar"
            Me.m_frm.pictureColegiados.ResourceKeyForImage = "imgPequeArquitecto"
            Me.m_frm.pictureEncargantes.ResourceKeyForImage = "imgPequeEncargante"
            Me.m_frm.pictureOtrosTecnicos.ResourceKeyForImage = "imgpequeotrostecnicos"
            Me.m_frm.treeTipologia.ResourceKeyForText = "TextVacio"
            Me.m_frm.CheckBoxITE.ResourceKeyForText = "TextVacio"
            Me.m_frm.CheckBoxEnvioAdministracion.ResourceKeyForText = "TextEnvioAdministracion"
            Me.m_frm.CheckBoxAdicional.ResourceKeyForText = "TextDocumentacionAdicional"
            Me.m_frm.CheckBoxCambiosEdif.ResourceKeyForText = "TextModificacionesAfectanEdificacion"
            Me.m_frm.CheckBoxCambiosNonEdif.ResourceKeyForText = "TextModificacionesNoAfectanEdificacion"
            Me.m_frm.CheckBoxNuevoDocumento.ResourceKeyForText = "TextTipoNuevoDocumento"
            Me.m_frm.CheckBoxModificacions.ResourceKeyForText = "TextModificacionesDocumentacionVisada"
            Me.m_frm.GroupBoxTipoDocumento.ResourceKeyForText = "TextTipoDocumentoReg"
            Me.m_frm.GroupBoxNuevoCalculoTiposModificaciones.ResourceKeyForText = "TextTipoDocumentoReg"
            Me.m_frm.rbtModificacionesSustanciales.ResourceKeyForText = "TextSustanciales"
            Me.m_frm.rbtModificacionesNoSustanciales.ResourceKeyForText = "TextNoSustanciales"
            Me.m_frm.GroupBoxSustanciales.ResourceKeyForText = "TextVacio"
            Me.m_frm.labelDelegacionEntrega.ResourceKeyForText = "TextEntregadoEn"
            Me.m_frm.labelTramiteMunicipal.ResourceKeyForText = "TextTramiteMunicipal"
            Me.m_frm.rbtNuevoCalculoModificacionesSustanciales.ResourceKeyForText = "TextModificacionsustancial"
            Me.m_frm.rbtNuevoCalculoModificacionesBasicas.ResourceKeyForText = "TextCorrecionBasica"
            Me.m_frm.CheckBoxNuevoCalculoModificaciones.ResourceKeyForText = "TextModificaciones"
            Me.m_frm.checkBoxNuevoCalculoNuevoDocumento.ResourceKeyForText = "TextTipoNuevoDocumento"
            Me.m_frm.LabelFase.ResourceKeyForText = "TextFaseDocumentacionDe"
            Me.m_frm.GroupBoxObservaciones.ResourceKeyForText = "TextObservacionesDoc"
            Me.m_frm.WinLinkLabelAltaArquitectos.ResourceKeyForText = "TextAltaColegiado"
            Me.m_frm.WinLinkLabelBajaArquitectos.ResourceKeyForText = "TextbajaColegiado"
            Me.m_frm.WinLinkLabelAltapromotores.ResourceKeyForText = "TextAltaencargante"
            Me.m_frm.WinLinkLabelBajapromotores.ResourceKeyForText = "Textbajaencargante"
            Me.m_frm.WinLinkLabelAltaAgentes.ResourceKeyForText = "TextAltaprofesional"
            Me.m_frm.WinLinkLabelBajaAgentes.ResourceKeyForText = "TextBajaprofesionales"
            Me.m_frm.WinLabelTituloComplementario.ResourceKeyForText = "TextTitulocomplementario"
            Me.m_frm.WinLinkLabeInfo.ResourceKeyForText = "TextVeragentes"
            Me.m_frm.WinLinkLabelCambiartipoEncargo.ResourceKeyForText = "TextModificarTipologiaEncargo"
            Me.m_frm.CheckBoxRequerimientoMunicipal.ResourceKeyForText = "TextRequeridoAyuntammiento"
            Me.m_frm.labelorigen.ResourceKeyForText = "TextVacio"

        Catch exSave As LogSavedException
            Throw exSave
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

        Try
            ' Layout stays suspended while the combos, tree and form title change, and resumes
            ' with a forced layout pass.
            Me.m_frm.SuspendLayout()

            ' Reloads when the language changed, or on the first call for a form with no DataSet
            ' or for a new document; the And operands are plain Booleans, so evaluating both is
            ' harmless.
            If m_iCurrentLanguage <> ResourcesPool.ActualLanguage OrElse _
                (m_dSetDocumento Is Nothing And Not m_bLenguajeCargado) OrElse _
                (m_frm.bEsDocumentoNuevo And Not m_bLenguajeCargado) Then

                m_iCurrentLanguage = ResourcesPool.ActualLanguage
                RellenarCombosFromCache()
                CargarTreeViewTipologias()
                ' Fails on the first pass because m_bLenguajeCargado is still False, so document
                ' values are put back only on a later language change for an existing document,
                ' after the combos were rebuilt.
                If Not m_frm.bEsDocumentoNuevo And m_bLenguajeCargado Then
                    RellenarControlesDocumento()
                    ' The tree's text is reset to the selected node's path.
                    Me.m_frm.treeTipologia.Text = Me.m_frm.treeTipologia.SelectedPath
                End If
                ConfigurarToolTip()
                ' Once this is set, the last two reload conditions are false, and later calls
                ' reload only when the language changes.
                m_bLenguajeCargado = True
            End If

            If m_frm.bEsDocumentoNuevo Then
                Me.m_frm.Text = ResourcesPool.GetString("TextNuevoDocumento")
                Me.m_frm.listViewDatosTecnicos.Visible = False
            Else
                ' The expediente code has its spaces removed, e.g. "12 345" is shown as "12345"
                ' after the "TextDoc" text.
                Me.m_frm.Text = ResourcesPool.GetString("TextDoc") & Replace(Me.m_frm.textBoxExpediente.Text, " ", "")
                ' When TORNERA is set, the technical data list is always hidden, even for
                ' existing documents.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    Me.m_frm.listViewDatosTecnicos.Visible = False
                Else
                    Me.m_frm.listViewDatosTecnicos.Visible = True
                End If
            End If

            MostrarTextoGroupBoxColegiadosEncargantes()
            Me.m_frm.ResumeLayout(True)

            ' These two captions are set after layout resumes, each with a trailing space added.
            Me.m_frm.groupBoxCaracteristicas.text = ResourcesPool.GetString("Textcaracteristicas") & " "
            Me.m_frm.groupBoxSituacion.text = ResourcesPool.GetString("TextSituacion") & " "

            ' The origin label is given the fixed text "Web" only when it is visible; it is not
            ' localized.
            If Me.m_frm.labelorigen.Visible Then
                Me.m_frm.labelorigen.Text = "Web"
            End If

        Catch exSave As LogSavedException
            Throw exSave
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

End Class
