Option Strict Off
Option Explicit On

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports Gui
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor


Partial Public Class FormDocumentosCode

    'Contiene el identificativo del documento que se muestra
    Dim m_iIdTipoDocumento As Integer

    'Contiene la información del documento que se muestra

    'Tabla funciones
    Dim m_dSetFunciones As DataSet

    'Tabla tipologías
    Dim m_dSetTipologias As DataSet
    'Objeto documento para obtener toda la información referente al mismo.
    Dim m_oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

    'Valores tipo de documento a renuncia
    Dim KEY_TIPOS_DOCUMENTOS_RENUNCIA As String = "TiposDocumentosRenuncia"
    Dim KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"

    'Controles de comprobación del porcentaje asignado a los arquitectos en el momento de salvar datos.
    Dim m_bErrorEnPorcentajesCol As Boolean
    Dim m_bErrorEnPorcentajesEnc As Boolean
    Dim m_bErrorEnPorcentajesPro As Boolean


    Public Event FormShow As FormShowEventHandler

    Friend WithEvents PrintPreviewDialogDocumento As System.Windows.Forms.PrintPreviewDialog

    ' Trabajo De sirve para saber si el usuario ya ha seleccionado un tipo de trabajo ( en el caso
    ' de que el terreno se encuentre inscrito en un trabajo
    Dim m_bTipoTrabajoYahaSidoSeleccionado As Boolean

    Friend m_sCodigoDocumento As String
    Dim m_bDocumentoAlmacenado As Boolean


    'Indica si se disparan los eventos
    'Indica si se activa la traza
    Friend m_bActivarTraza As Boolean

    'Indica si se activa profesionales
    Friend m_bActivarProfesionales As Boolean


    'Indica si se está cancelando
    Dim m_bCancelando As Boolean

    Dim m_bNoPodemosCambiarTitulo As Boolean
    Dim m_bModoNuevosTitulos As Boolean

    'Indica si se ha cargado el lenguaje

    Private Const CONST_ENVIO_COMPLETO = 1
    Dim m_iAtributoEnvioAdministracion As Byte

    'Define si el modelo de comprobación sigue el modelo clásico o el económico-administrativo
    'Font Predeterminada para los rebases de columna
    Private m_Font As New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular)
    ' Alto del formulario
    Const TAM_CONTRAIDO As Integer = 387
    Const TAM_EXTENDIDO As Integer = 660
    Private m_bArquitectosPersonalesSiempreFirman As Boolean

    ''' <summary>
    ''' Marks a document not yet stored. The constructor for a new document sets the id to this
    ''' value.
    ''' </summary>
    Friend Const ID_DOCUMENTO_NUEVO As Integer = -1
    Private Const ID_EXPEDIENTE_NUEVO As Integer = -1

    Private Const CAMPO_PERSONA_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_PERSONA_NIF As String = "Nif"
    Private Const CAMPO_PERSONA_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_PERSONA_NOMBRE As String = "Nombre"
    Private Const CAMPO_PERSONA_APELLIDO1 As String = "Apellido1"
    Private Const CAMPO_PERSONA_APELLIDO2 As String = "Apellido2"
    Private Const CAMPO_PERSONA_NACIMIENTO As String = "Fecha_Nacimiento"
    Private Const CAMPO_PERSONA_SEXO As String = "Sexo"
    Private Const CAMPO_PERSONA_EMPLEADO As String = "EsEmpleado"
    Private Const CAMPO_PERSONA_ARQUITECTO As String = "EsArquitecto"
    Private Const CAMPO_PERSONA_ENCARGANTE As String = "EsEncargante"
    Private Const SEXO_HOMBRE As String = "H"
    Private Const SEXO_MUJER As String = "M"

    Private Const CAMPO_ORGANISMOS_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_ORGANISMOS_NIF As String = "Nif"
    Private Const CAMPO_ORGANISMOS_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_ORGANISMOS_NOMBRE As String = "Nombre"
    Private Const CAMPO_ORGANISMOS_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"

    Private Const CAMPO_ENCARGANTES_ID_ENCARGANTE As String = "Id_Encargante"
    Private Const CAMPO_ENCARGANTES_TIPO_ENCARGANTE As String = "Id_Tipo"

    Private Const TABLA_TIPO_ORGANISMO As String = "Tipos_Organismos_Idiomas"
    Private Const KEY_DESEA_GUARDAR_FASES As String = "TextDeseaGuardarFases"
    Private Const CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE As Integer = -99
    Private Const FORMATO_GRID_CELDA_MONETARIA_EDICION As String = "#,##0.00"
    Private Const ID_ENCARGANTE_PERSONA As Integer = -1

    Private Const VALOR_POR_DEFECTO_TRABAJODE As Integer = 1
    Private Const VALOR_POR_DEFECTO_TIPOTRAMITE As Integer = 0
    Private Const VALOR_POR_DEFECTO_TRATAMIENTO As Integer = 1

    ''' <summary>
    ''' Builds the form for a new document in the given file. The document id stays
    ''' ID_DOCUMENTO_NUEVO until it is stored.
    ''' </summary>
    Friend Sub New(ByVal form As FormDocumentos, ByVal iIdExpediente As Integer)
        MyBase.New()
        Try

            m_frm = form

            m_iIdDocumento = ID_DOCUMENTO_NUEVO
            m_iIdExpediente = iIdExpediente
            m_oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

            m_dSetDocumento = New DataSet
            CommonInit()
            m_frm.bEsDocumentoNuevo = True
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds the form for an existing document. The form id combines both ids, for example file 10
    ''' and document 25 give "Doc. 10,25".
    ''' </summary>
    Friend Sub New(ByVal form As FormDocumentos, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        MyBase.New()
        Try

            m_frm = form

            'Partimos de un documento ya existente
            m_iIdDocumento = iIdDocumento
            m_iIdExpediente = iIdExpediente
            'Añadir id al formulario
            m_frm.FormId = "Doc. " & iIdExpediente & "," & iIdDocumento

            'Recuperar el objeto documento desde BD
            m_oDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            CommonInit()
            m_frm.bEsDocumentoNuevo = False
            ' An existing document already has its type of work chosen, so it is not asked for
            ' again.
            m_bTipoTrabajoYahaSidoSeleccionado = True
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Setup shared by both constructors. It keeps the button panel disabled until loading decides
    ''' whether it may be used.
    ''' </summary>
    Private Sub CommonInit()
        Try

            'Establece las "keys" de los recursos de cadena utilizados en este formulario
            SetResourceKeys()

            m_iCurrentLanguage = ActualLanguage

            m_frm.panelbotones.Enabled = False
            m_frm.labelMuestraFechaVisado.EmbeddedInControl = True

            m_frm.comboCarpeta.DropDownStyle = ComboBoxStyle.DropDown
            m_frm.winDataGridEncargantesDocumento.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.AlwaysVisible
            m_frm.dataGridColegiadosDocumento.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.AlwaysVisible
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The order of the steps matters. The document is fetched before the work model is chosen, the
    ''' model before the controls are filled, and office permissions are applied after the controls
    ''' exist.
    ''' </summary>
    Friend Sub FormDocumentos_Load()
        Dim frm As CacheBDCliente = New CacheBDCliente
        Try
            Try

                m_bArquitectosPersonalesSiempreFirman = System.Configuration.ConfigurationSettings.AppSettings.Get("ArquitectosPersonalesSiempreFirman")

                'Activamos la traza
                m_bActivarTraza = System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")

                'Activamos profesionales
                Try
                    ' Only this setting is wrapped so that a missing or non-Boolean value becomes
                    ' False. The two settings above are converted without a guard, so such a value
                    ' there ends the whole load.
                    m_bActivarProfesionales = System.Configuration.ConfigurationSettings.AppSettings.Get("Activarprofesionales")
                Catch ex As Exception
                    m_bActivarProfesionales = False
                End Try


                'Indicamos que se está cargando
                m_frm.SuspendLayout()

                'Deshabilitamos menús e iconos de la barra de botones referentes a alta de colegiados...
                DeshabilitarBotones()

                'Pasamos al frente el grupo con la información del expediente
                m_frm.gridAtributos.BringToFront()

                ' The row height is set through GridControlBase, where DefaultRowHeight is
                ' declared.
                DirectCast(m_frm.gridAtributos, Syncfusion.Windows.Forms.Grid.GridControlBase).DefaultRowHeight = 17

                'Creamos el DataSet donde guardaremos los datos del documento...

                '...Sólo hay que devolver el IdTitulo y el nombre
                DameDocumento()

                ' An existing id that returns no "Documento" rows is shown as a new document. This
                ' runs before ComprobacionControlesNuevosDocumentos, so with no rows the work
                ' model is chosen from the entry date, not from the stored record.
                If m_frm.bEsDocumentoNuevo = False AndAlso
                       Not m_dSetDocumento Is Nothing AndAlso
                       m_dSetDocumento.Tables("Documento").Rows.Count() = 0 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoMostradoInexistente"))
                    m_frm.bEsDocumentoNuevo = True
                End If

                ComprobacionControlesNuevosDocumentos()


                'Si no es obrar oficial metemos los datos del documento en las cajas
                RellenarControlesDocumento()

                'Comprobamos que los porcentajes de los colegiados son los valores por defecto
                ComprobarPorcentajesColegiados()

                'Comprobamos que los porcentajes de los encargantes son los valores por defecto
                ComprobarPorcentajesEncargantes()

                If m_frm.bEsDocumentoNuevo = False Then
                    'Estamos modificando un documento
                    m_frm.ChangeDisplayMode(DisplayModes.Edit)
                Else
                    'Estamos creando un nuevo documento
                    m_frm.winDataGridEncargantesDocumento.ChangeDisplayMode(DisplayModes.Edit)
                    m_frm.dataGridColegiadosDocumento.ChangeDisplayMode(DisplayModes.Edit)
                End If

                If m_frm.bEsDocumentoNuevo = True Then
                    'Si estamos creando un nuevo documento...
                    m_frm.Text = ResourcesPool.GetString("TextNuevoDocumento")
                    'Ordenamos que se oculte el grupo de los Colegiados
                    MostrarColegiadosEncargantesDatosTecnicos(False)
                    ComprobarValorDefectoEnvioAdministracion()

                    ComprobarMostrarEnvioAdministracion()
                Else
                    'Si estamos modificando un documento...
                    'Ponemos el título de la ventana con el código del expediente.
                    m_frm.Text = ResourcesPool.GetString("TextDoc") & Replace(m_frm.textBoxExpediente.Text(), " ", "")
                End If

                'Ocultamos el DTpicker de fecha de visado ya que me descuadra el diseño.
                m_frm.dtFechaVisado.Visible = False

                ComprobarMostrarTextBoxExpedienteCodigoArchivo()
                m_frm.TextoBoxTituloComplementario.Visible = True

                'Ya estamos vivos
                m_frm.ResumeLayout(True)

                'Hay que ocultar los tipos de trabajo.
                If ComponentesDeServidor.Constantes.TORNERA And m_bNuevoModeloTrabajos = False Then
                    'para los estudios esto no hay que mostrarlo
                    m_frm.comboTipoTramite.Visible = False
                    m_frm.labelTipoTramite.Visible = False
                End If

                'comprobar que tenemos permisos para consultar la pestaña del documento
                'necesitamos permisos tanto si es nuevo como si
                'está ya insertado
                'para los estudios se puede insertar cualquier documento
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ' The office permission check only applies to an existing document that was
                    ' actually found. A new document is checked later against the office taken
                    ' from its archive code.
                    If m_frm.bEsDocumentoNuevo = False AndAlso _
                           Not m_dSetDocumento Is Nothing AndAlso _
                           m_dSetDocumento.Tables("Documento").Rows.Count() > 0 Then
                        'si clickamos sobre alguno de estos controles nos aseguramos de tener permiso de edición
                        ' con la de grabar basta
                        If Not Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(IdDelegacionTramite) Then
                            ' Without edit permission for the processing office, the controls are
                            ' put into query mode but the document is still shown.
                            ControlesModoConsultaDelegacion()
                        End If
                    End If
                End If

                ConfigurarToolTip()

                'Habilita o deshabilita sucesivamente el menú del tree view.
                HabilitacionMenu()

                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    'Comprobar si se trata de un trabajo interdelegacional
                    ComprobarInterterritorial()
                    If m_frm.bEsDocumentoNuevo Then
                        'Solo para los documentos nuevos dejamos crear documentos sólo hasta el punto de poder 
                        ' darle a cancelar.
                        If Not Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(DameIdDelegacionDeCodigo(m_frm.TextBoxExpedienteCodigoArchivo.Text.Trim.Substring(0, 2))) Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoEsPosibleCreardocumentos"))
                            ' Only saving is taken away; the form stays open and Cancel is still
                            ' available, so the user can leave without creating anything.
                            m_frm.ButtonGuardar.Visible = False
                            m_frm.Refresh()
                        End If
                    End If

                End If

                ' This runs for every document. A new document has already passed through it once
                ' above, before the office and interterritorial checks.
                ComprobarMostrarEnvioAdministracion()

                If ComponentesDeServidor.Constantes.TORNERA AndAlso ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                    'Solo si clicamos el menú contextual sobre alguno de los colegiados nos aseguramos de tener
                    'permisos de edición
                    'en estudios, si el perfil es de consulta lo primero que nos salta es el error de que no tenemos permisos
                    'si clickamos sobre el panel de agentes. Por tanto hacemos transparente el panel de agentes y desplazamos dos
                    ' hasta detrás del cuadro de tipología para que sean clickables su menú contextual.En estudios
                    'añadimos la comprobación de DatosTécnicos estudios

                    If m_bNuevoModeloTrabajos = True AndAlso m_frm.IdTituloDocumento <> FormDocumentos.TYPE_CERTIFICADO_FINAL_OBRA AndAlso
                        Not SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(m_frm.IdTituloDocumento) Then

                        'Si se trata de conformidad técnica o certificado final, dejamos el panel de "agentes" 
                        ' como hasta ahora.
                        m_frm.WinLinkLabeInfo.ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorMenuContextualLabel)
                        m_frm.WinLinkLabeInfo.Visible = True
                        m_frm.WinLinkLabeInfo.BringToFront()

                        m_frm.GroupboxColegiadosEncargantes.Visible = False

                    Else
                        'Subimos la altura del formulario.
                        m_frm.Height = m_frm.GroupboxColegiadosEncargantes.Top + m_frm.GroupboxColegiadosEncargantes.Height + 50
                    End If

                    ' This is called with True only in the studio modal branch.
                    EditarDocumentoActual(True)


                    'En modo edición se habilita el botón de cambio de registro
                    'sólo en el caso de que sea un encargo y el documento no esté totalmente firmado por el 
                    'técnico responsable, siempre que no esté en modo consulta.
                    If ComponentesDeServidor.Constantes.TORNERA AndAlso m_frm.IdTituloDocumento = FormDocumentos.TYPE_DOCUMENTO_ENCARGO AndAlso
                       (m_frm.IdObjetoUnicoWorkflow < 0 Or m_frm.EnvioCompleto = 0) AndAlso
                       ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                        m_frm.WinLinkLabelCambiartipoEncargo.Visible = True
                    End If

                    ' The button panel disabled in CommonInit is turned back on only in this
                    ' branch.
                    m_frm.panelbotones.Enabled = True
                    m_frm.ButtonCancelar.Enabled = True

                End If

                If ComponentesDeServidor.Constantes.TORNERA Then
                    ' In studios the technical data list is hidden and moved behind, at the height
                    ' of the observations box.
                    m_frm.listViewDatosTecnicos.Visible = False
                    m_frm.listViewDatosTecnicos.Top = m_frm.GroupBoxObservaciones.Top
                    m_frm.listViewDatosTecnicos.SendToBack()
                Else
                    ' Outside studios the form height is fixed at 800, and the technical data list
                    ' is placed 8 pixels below the agents group box.
                    m_frm.Height = 800
                    m_frm.listViewDatosTecnicos.Top = m_frm.GroupboxColegiadosEncargantes.Top + m_frm.GroupboxColegiadosEncargantes.Height + 8
                End If


                MostrarTextoGroupBoxColegiadosEncargantes()

                ComprobarAplicacionOrigen()

                ' This flag is set only once loading has finished. Until then the two calculation
                ' checkbox handlers do nothing, so filling the controls during the load cannot
                ' toggle the paired checkbox.
                m_bLanzarEvento = True

            Catch logEx As LogSavedException
                Throw logEx
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        Finally
            ' The local cache client is released whether or not the load succeeded.
            frm = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Switches the visible controls between the old and new work models. Each branch sets the same
    ''' groups of controls in opposite states, so a control added to one branch must be set in the
    ''' other as well.
    ''' </summary>
    Private Sub ComprobacionControlesNuevosDocumentos()
        Try
            'Se han añadido dos controles sobre el documento:
            'btnTrabajoDe y btnComentarios para trabajar con los 
            'nuevos calculos de las modificaciones. Para ser coherente con la  

            'documentación ya cargada estos controles se 
            'tan solo podrán ser visbles a partir de 

            If Not m_dSetDocumento Is Nothing AndAlso
                   m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                ' The work model is taken from the stored record. A null id_tipo_grupo_obra means
                ' the old model; any value means the new one.
                If m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_grupo_obra") Is DBNull.Value Then
                    'Si no hay grupo de obra es un modelo antiguo. Si es nuevo, hay grupo
                    m_bNuevoModeloTrabajos = False
                Else
                    m_bNuevoModeloTrabajos = True
                End If
            Else
                ' With no stored row (a new document, or an id that was not found), the model
                ' depends only on the entry date in dtPickerFechaEntrada.
                m_bNuevoModeloTrabajos = Utilidades.bEntradaEnVigorNuevoCalculoComplejidad(m_frm.dtPickerFechaEntrada.Value)
            End If
            If m_bNuevoModeloTrabajos Then
                'Adaptación a la nueva normativa de visados. 2011.

                m_frm.GroupBoxTipoDocumento.Visible = False
                m_frm.GroupBoxNuevoCalculoTiposModificaciones.Visible = True
                m_frm.labelTipologia.Visible = False
                m_frm.treeTipologia.Visible = False


                m_frm.comboTipoTramiteMunicipal.Visible = True
                m_frm.labelTramiteMunicipal.Visible = True

                m_frm.comboTipoGrupoObra.Visible = True
                m_frm.comboTrabajoDe.Visible = False

                m_frm.ComboFaseDocumentacion.Visible = True
                m_frm.LabelFase.Visible = True

                'En vez de mostrar el control de información de resultados de comprobacion, haremos su 
                ' pareja. Un control de tipo progress.
                m_frm.progressCaracteristicas.Visible = False
                If ComponentesDeServidor.Constantes.TORNERA AndAlso ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                    ' A width of 0 hides the visa user box without changing its Visible state, and
                    ' the agents box takes the width of the calculation group.
                    m_frm.TextBoxUsuarioVisador.Width = 0
                    m_frm.GroupboxColegiadosEncargantes.Width = m_frm.GroupBoxNuevoCalculoTiposModificaciones.Width
                End If
            Else
                'Dos documentos que utilicen el mismo tipo de menú de documento
                'Estos documentos no van a tener el control de fases ni trabajos a de

                m_frm.GroupBoxTipoDocumento.Visible = True
                m_frm.GroupBoxNuevoCalculoTiposModificaciones.Visible = False

                m_frm.comboTipoGrupoObra.Visible = False
                m_frm.comboTrabajoDe.Visible = True
                m_frm.comboTrabajoDe.BringToFront()
                m_frm.labelTipologia.Visible = True
                m_frm.treeTipologia.Visible = True

                m_frm.comboTipoTramiteMunicipal.Visible = False
                m_frm.labelTramiteMunicipal.Visible = False

                m_frm.ComboFaseDocumentacion.Visible = False
                m_frm.LabelFase.Visible = False


                m_frm.comboTratamiento.BringToFront()
                ' Under the old model, observations take the width of the typology tree.
                m_frm.textBoxObservaciones.Width = m_frm.treeTipologia.Width

                m_frm.progressCaracteristicas.Visible = True

            End If
            MostrarTextoGroupBoxColegiadosEncargantes()
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Función auxiliar para saber si se muestran botones
    Private Sub MostrarButonesAltaBajaAgentes()
        Try
            ' The add and remove links appear only when the matching context menu exists and the
            ' document has not been completely sent (EnvioCompleto = 0).
            m_frm.WinLinkLabelAltaArquitectos.Visible = Not m_frm.m_oMenuAltaColegiado Is Nothing And m_frm.EnvioCompleto = 0
            m_frm.WinLinkLabelBajaArquitectos.Visible = Not m_frm.m_oMenuBajaColegiado Is Nothing And m_frm.EnvioCompleto = 0

            m_frm.WinLinkLabelAltaArquitectos.Enabled = m_frm.WinLinkLabelAltaArquitectos.Visible
            ' Remove stays disabled while the grid has no records, so there is always something to
            ' remove when it is enabled.
            m_frm.WinLinkLabelBajaArquitectos.Enabled = m_frm.WinLinkLabelBajaArquitectos.Visible And m_frm.dataGridColegiadosDocumento.Binder.RecordCount > 0

            m_frm.WinLinkLabelAltapromotores.Visible = Not m_frm.m_oMenuAltaEncargante Is Nothing AndAlso m_frm.EnvioCompleto = 0
            m_frm.WinLinkLabelBajapromotores.Visible = Not m_frm.m_oMenuBajaEncargante Is Nothing AndAlso m_frm.EnvioCompleto = 0

            m_frm.WinLinkLabelAltapromotores.Enabled = m_frm.WinLinkLabelAltapromotores.Visible
            m_frm.WinLinkLabelBajapromotores.Enabled = m_frm.WinLinkLabelBajapromotores.Visible And m_frm.winDataGridEncargantesDocumento.Binder.RecordCount > 0

            ' The agents links follow the visibility of the professionals grid instead of a menu.
            m_frm.WinLinkLabelAltaAgentes.Visible = m_frm.WinDataGridProfesionales.Visible AndAlso m_frm.EnvioCompleto = 0
            m_frm.WinLinkLabelBajaAgentes.Visible = m_frm.WinDataGridProfesionales.Visible AndAlso m_frm.EnvioCompleto = 0

            m_frm.WinLinkLabelAltaAgentes.Enabled = m_frm.WinLinkLabelAltaAgentes.Visible
            m_frm.WinLinkLabelBajaAgentes.Enabled = m_frm.WinLinkLabelBajaAgentes.Visible And m_frm.WinDataGridProfesionales.Binder.RecordCount > 0
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Checking "modificaciones" shows the correction options and clears "nuevo documento".
    ''' Unchecking hides the options and checks "nuevo documento" again.
    ''' </summary>
    Friend Sub CheckBoxNuevoCalculoModificaciones_CheckedChanged()
        Try
            'Para forzar la aaparicion de los grupos de radio buttons
            If m_bLanzarEvento Then
                'El caso del checkBoxNuevoCalculoModificaciones
                If m_frm.CheckBoxNuevoCalculoModificaciones.Checked Then
                    'Ha saltado el evento de seleccionar el check de modificaciones

                    'MOSTRAMOS Los valores aplicables a modificaciones

                    If Not m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked And _
                       Not m_frm.rbtNuevoCalculoModificacionesBasicas.Checked Then
                        ' If neither radio button is selected, "sustanciales" becomes the default,
                        ' so the correction type shown always has a value.
                        m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked = True
                    End If
                    m_frm.rbtNuevoCalculoModificacionesSustanciales.Refresh()
                    m_frm.rbtNuevoCalculoModificacionesBasicas.Refresh()
                    m_frm.rbtNuevoCalculoModificacionesSustanciales.Visible = True
                    m_frm.rbtNuevoCalculoModificacionesBasicas.Visible = True
                    m_frm.GroupBoxNuevoCalculoTipoCorreccion.Visible = True
                    'El check de nuevo documento es el opuesto al de modificaciones
                    m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked = False
                Else
                    'Ha saltado el evento de deseleccionar el check de modificaciones

                    m_frm.rbtNuevoCalculoModificacionesSustanciales.Visible = False
                    m_frm.rbtNuevoCalculoModificacionesBasicas.Visible = False
                    m_frm.GroupBoxNuevoCalculoTipoCorreccion.Visible = False
                    'El check de nuevo documento es el opuesto al de modificaciones
                    m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked = True
                End If
            End If
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The two calculation checkboxes are kept opposite each other. Checking one clears the other.
    ''' That handler then assigns the first checkbox the value it already has, which raises no
    ''' CheckedChanged event, so the handlers do not call each other in a loop.
    ''' </summary>
    Friend Sub CheckBoxNuevoCalculoNuevodocumento_CheckedChanged()
        Try
            'Para forzar la aaparicion de los grupos de radio buttons
            If m_bLanzarEvento Then
                If m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked Then
                    'Ha saltado el evento de seleccionar el check de modificaciones
                    'El checkBoxNuevoCalculoNuevoDocumento es el opuesto de modificaciones
                    m_frm.CheckBoxNuevoCalculoModificaciones.Checked = False
                Else
                    'Ha saltado el evento de deseleccionar el check nuevo documento
                    'El checkBoxNuevoCalculoNuevoDocumento es el opuesto de modificaciones             
                    m_frm.CheckBoxNuevoCalculoModificaciones.Checked = True
                End If
            End If
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' This toggles the agents group box. When shown, the form grows to the box bottom plus 50
    ''' pixels; when hidden, it shrinks to the box top plus 50.
    ''' </summary>
    Friend Sub MostrarOcultarAgentes()
        Try
            'Si el Listbox no está visible cambio a visible.
            If m_frm.GroupboxColegiadosEncargantes.Visible = False Then
                m_frm.GroupboxColegiadosEncargantes.Visible = True
                'Aumento la altura del formulario.
                m_frm.Height = m_frm.GroupboxColegiadosEncargantes.Top + m_frm.GroupboxColegiadosEncargantes.Height + 50
            Else
                'Reducimos la altura del formulario.
                m_frm.Height = m_frm.GroupboxColegiadosEncargantes.Top + 50
                ' The height is reduced before hiding the box, while Top still gives the place to
                ' cut at.
                m_frm.GroupboxColegiadosEncargantes.Visible = False
            End If
            MostrarTextoGroupBoxColegiadosEncargantes()
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
End Class
