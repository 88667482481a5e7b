' Second panel of a new-document wizard. It takes a DataSet of catalog tables and a DataTable with
' one row per document type to create from the shared choices Hashtable, and binds that table to a
' grid. In the grid each row gets a processing type and one of three exclusive flags, and a tree
' shows the folder structure of the selected row. SetUserChoice loads state only when arriving
' from panel 1, then CargarGrid binds the table and EstablecerPropiedadesFormulario draws the
' first tree. Grid clicks and cell changes redraw it through DesplegarArbol and GenerarArbol.
' GetNextPanel validates through ComprobarDatos, and GetUserChoice writes the results back.
Imports System.Web
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Generic
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades
Imports SolteVan.ComponentesDeServidor
Imports Syncfusion.Windows.Forms.Grid
Imports System.Drawing
Imports System
Imports Generic.log
Imports Generic.UtilityForms
Imports Generic.resources
Imports WinControls.ListView.Enums

Partial Public Class WizardDocumentoNuevoPaso2
    Inherits Gui.Forms.WinUserControl
    Implements Generic.UtilityForms.IWizardable
    Implements Generic.Resources.IResourceKeys


#Region "Objects & Variables"
    Dim m_dSetTipos As DataSet                   'Dataset con los datos de los documentos creables
    Dim m_dSetDatos As DataSet                   'Dataset con los datos de los documentos ya existentes
    ''' <summary>
    ''' Expediente id read from DOCUMENTONUEVOEXPEDIENTE in SetUserChoice; CargarDocumentos passes
    ''' it, with the thematic group, phase and subphase, to the server-side Documento component to
    ''' ask which types can be created.
    ''' </summary>
    Dim m_iIdExpediente As Integer
    Dim m_iIdGrupoTematico As Integer
    Dim m_iIdTipoTramiteMunicipal As Integer
    Dim m_iIdFase As Integer
    Dim m_sSubfase As String
    Dim m_bEsPosibleModificacion As Boolean
    Dim m_bEsPrimerDocumento As Boolean        'Para saber si el documento que se acaba de rellenar es el primero. 
    'A partir de ese documento se decidira QueDocs se pueden crear posteriormente

    'ATENCION, SON IDS DE LA TABLA TIPOS_DOCUMENTOS, NO LOS IDS DE TIPOS_DOCUMENTOS_FASES
    Dim m_iIdTipoDocumentoTituloSeleccionado As Integer 'Para saber que rama del arbol se visualizara
    Dim m_bTipoDocumentoTituloSeleccionadoEsModificado As Boolean
    ''' <summary>
    ''' Set in Grid_CurrentCellChanged to 0 or 2 only. GetColorDeDocumentacionCarpeta reads it as a
    ''' Boolean, so any nonzero value paints every folder of the tree teal in the normal font.
    ''' </summary>
    Dim m_iTipoDocumentoTramite As Byte 'TipoRegistro o tipoVisado Para saber que rama del arbol se visualizara
    Dim m_iIdExpedienteSeleccionado As Integer

    Dim m_iIdDocumentoSeleccionado As Integer 'A la navegacion para atras
    Dim m_iIdDocumentoSeleccionadoModificar As Integer 'A la navegacion para atras, para saber si modificas

    Dim m_dRowDocumentosVisados() As DataRow    'Para saber que documentos NO se pueden modificar
    Dim m_bPopUpModificacionesMostrado As Boolean   'Para saber si el popup de peligro por modificacion de documentos visados mostrado
    ''' <summary>
    ''' Documentation ids kept by treeCarpetas_CheckedChanged: a checked node's id is added once and
    ''' an unchecked node's id is removed, so no id is ever listed twice.
    ''' </summary>
    Dim m_oIdsEstructurasAInsertar As System.Collections.ArrayList

    'Coleccion que matiene asociada la fase con los tipos de documentos creables 
    'para no tener que cargarlos cada vez que un documento es visado y se modifica uno por debajo 
    'Coleccion (Key,Value)=(IdFase, ListaIDS de los docs creables(ids tabla Tipos_Documentos)
    Dim m_oIdsTiposDocumentosCreablesPorFase As Hashtable
    ''' <summary>
    ''' The DOCUMENTOSSELECCIONADOS table itself, since CType only casts the Hashtable entry and
    ''' does not copy it. CargarGrid and ComprobarDatos add columns to it and the grid is bound to
    ''' it, so every holder of that reference sees those changes. Columns are read both by name and
    ''' by the positions in ColumnasTiposDocumentos.
    ''' </summary>
    Dim m_dTableDocumentos As DataTable
    ''' <summary>
    ''' Read from DOCUMENTOMODOCOMUNICACIONENCOMENDA when SetUserChoice loads, and read again at the
    ''' end of every GetUserChoice.
    ''' </summary>
    Dim m_bModoComunicacionEncomenda As Boolean
    ''' <summary>
    ''' When true, a checked chkClonarColegiados enables Next and disables Finish, both on entry and
    ''' on every toggle. ComprobarDatos then skips the final confirmation message and the clearing
    ''' of the colegiados table.
    ''' </summary>
    Dim m_bModoTrabajosConComunicacionEncomendaInexistente As Boolean
    ''' <summary>
    ''' Raised by GetPreviousPanel and cleared when SetUserChoice reloads from panel 1. While true,
    ''' GetUserChoice keeps the DocumentosCrear snapshot already stored in m_dSetDatos instead of
    ''' replacing it with the grid's current data.
    ''' </summary>
    Dim m_bVolviendoAtras As Boolean  'Para saber si estamos volviendo atras o navegando hacia delante
    Dim m_bModalidadNoGuiadaEstructuraDocumental As Boolean 'Si solo existe el GD Basico se permitirá NO guiada (si no no existirian trabajos existentes)
    Dim m_iTipoEstructura As Byte ' tipo de estructura definida en los parámetros. Se usa para saber qué opciones integraran la documental en Guiada o No guiada.
    '1=guiada, 2=no guiada, 0 = ambas
    Dim m_bConvenioAdministracion As Boolean ' Indica si esta adherido al convenio de la administracion (Abogacia)
    ''' <summary>
    ''' Modalidad_Presentacion table rebuilt on each load, with one row per document type that has
    ''' exactly two current documentary groups. GetUserChoice fills its
    ''' Estructura_Documental_No_Guiada column and attaches it to m_dSetDatos.
    ''' </summary>
    Dim m_dTableModalidadGuia As DataTable
    ''' <summary>
    ''' Combo source for the processing-type column: the TIPOS_Documentos_VisadoTramite table
    ''' returned by CargarComboTramite, showing nombre and storing id_visado_tramite.
    ''' </summary>
    Dim dTableTramite As DataTable
    'Fuentes
    Dim m_FontBold As Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
    ''' <summary>
    ''' GetColorDeDocumentacionCarpeta gives m_FontBold to folders whose file is required and
    ''' m_FontNormal to the rest; CrearLabelNota uses the same two fonts for the matching legend
    ''' entries.
    ''' </summary>
    Dim m_FontNormal As Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular)
    Dim m_FontGrande As Font = New Font("Microsoft Sans Serif", 9.25, FontStyle.Regular)
    Dim m_iIdTituloCambiar As Integer ' Esta variable se usa para saber si estamos ante el cambio de titulo o es cuando seleccionamos por primera vez
    'y se le asocia el tipo de estructura por defecto
    Dim m_iIdTipoRamaDocumento As SolteVan.ComponentesDeServidor.Constantes.TiposRamas
    Dim m_bCambioDeTituloDocumentoADistintaRama As Boolean


#End Region

    ''' <summary>
    ''' SetResourceKeys runs after InitializeComponent because it writes texts and resource keys
    ''' into controls that the designer code creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de formularios requiere esta llamada.
        InitializeComponent()
        'agregar cualquier inicialización después de la llamada a InitializeComponent()
        'establecer los colores del formulario
        Me.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
        SetResourceKeys()
    End Sub

    ''' <summary>
    ''' Holder of one tiposRestriccionesReset value. Every assignment raises VariableChanged with
    ''' the new value, including an assignment that repeats the current one.
    ''' </summary>
    Public Class iTipoReset
        Private mValor As SolteVan.ComponentesDeServidor.Constantes.tiposRestriccionesReset

        Public Event VariableChanged(ByVal mvalue As SolteVan.ComponentesDeServidor.Constantes.tiposRestriccionesReset)

        Public Sub New()
        End Sub

        Public Property Variable() As SolteVan.ComponentesDeServidor.Constantes.tiposRestriccionesReset
            Get
                Return mValor
            End Get
            Set(ByVal value As SolteVan.ComponentesDeServidor.Constantes.tiposRestriccionesReset)
                mValor = value
                RaiseEvent VariableChanged(mValor)
            End Set
        End Property
    End Class

    'Fases y subfases de los trabajos
    Private Const FASE_BASICO As Integer = 1
    Private Const FASE_EJECUCION As Integer = 2


#Region "ISeleccionarElemento implements"

    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
        Catch exLog As LogSavedException
            Throw exLog
        Catch oEx As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Grid"
    Private Const PREFIJO_CONTROLES_TRAMITE_WEB As String = "TramiteWeb"

    ''' <summary>
    ''' Folder colours shared by GetColorDeDocumentacionCarpeta, treeCarpetas_CheckedChanged and
    ''' CrearLabelNota. CrearLabelNota matches on these exact values to pick each legend text, so
    ''' changing one colour changes both the nodes and their legend entry.
    ''' </summary>
    Private COLOR_CARPETA_OBLIGATORIA_ARCHIVO_REQUERIDO As Color = Color.Black
    Private COLOR_CARPETA_OBLIGATORIA_ARCHIVO_NO_REQUERIDO As Color = Color.Teal
    Private COLOR_CARPETA_OPCIONAL As Color = Color.Blue

    Private Const LONGITUD_TEXTO_TRUNCADO As Integer = -1

    ''' <summary>
    ''' Suffix stripped from the document name before it heads its web-procedure link in the message
    ''' that ComprobarDatos builds.
    ''' </summary>
    Private Const SUFIJOWEB As String = "- web"


#End Region

    ''' <summary>
    ''' Column positions of m_dTableDocumentos. Grid columns are one higher, because grid column 1
    ''' shows id_tipo_documento_titulo; for example, Tramite at 12 is edited in grid column 13, and
    ''' the three flags at 14 to 16 appear as grid columns 15 to 17.
    ''' </summary>
    Private Enum ColumnasTiposDocumentos
        id_tipo_documento_titulo = 0 'Id_tipo_documento_titulo
        id_fase = 1
        Fase = 2
        FaseParaAgrupar = 3
        Documento = 4
        Obligatorio = 5
        ComplejidadVisado = 6
        ComplejidadRegistro = 7
        VisadoObligatorio = 8
        RegistroObligatorio = 9
        UrlTramiteWEb = 10
        SoloModificados = 11
        Tramite = 12
        Seleccion = 13
        NuevoDocumento = 14
        CorrecionSustancial = 15
        CorrecionBasica = 16
    End Enum
#Region " IMAGE LIST"
    ' MODIFICAMOS SI Añadimos o Alteramos el Arraylist
    Private Const CARPETA_INDEX As Integer = 0
    Private Const DOCUMENTO_EDITABLE As Integer = 1
    Private Const EXPEDIENTE_INDEX As Integer = 2
    Private Const MEMORIA_INDEX As Integer = 3
    Private Const MEMORIA_VERIFICADO_KO_INDEX As Integer = 4
    Private Const MEMORIA_VERIFICADO_OK_INDEX As Integer = 5
    Private Const OTRO_DOCUMENTO_INDEX As Integer = 6
    Private Const PLANO_INDEX As Integer = 7
    Private Const PLANO_VERIFICADO_KO_INDEX As Integer = 8
    Private Const PLANO_VERIFICADO_OK_INDEX As Integer = 9
    Private Const PRESUPUESTO_INDEX As Integer = 10
    Private Const PRESUPUESTO_VERIFICADO_KO_INDEX As Integer = 11
    Private Const PRESUPUESTO_VERIFICADO_OK_INDEX As Integer = 12
    Private Const CARPETA_TORTAFEN As Integer = 13
    Private Const ICONO_VACIO As Integer = 14

    ''' <summary>
    ''' Second reference to treeCarpetas, assigned in EstablecerPropiedadesIniciales. It is Nothing
    ''' until then, which is why MuestraLoading and OcultaLoading check it before use.
    ''' </summary>
    Dim ContainerListViewCarpetas As WinControls.ListView.ContainerListView = Nothing
#End Region

#Region "Iconos Ayuda"
    ''' <summary>
    ''' Values appended to the UrlTramitacionTraballos setting to form help URLs. VB string
    ''' concatenation turns the enum into its number, so DocNueva adds 3.
    ''' </summary>
    Private Enum IconosAyuda As Integer
        Fases = 1
        Modificaciones = 2
        DocNueva = 3
        DocTecnicos = 4
        OtrosTramites = 5
    End Enum
#End Region


#Region "Configuracion Inicial"

    ''' <summary>
    ''' Three texts are read from ResourcesPool at once: the panel title and the two checkbox
    ''' captions. The other controls only receive resource keys, with TextVacio or Textvacio as
    ''' their text key.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Me.Text = ResourcesPool.GetString("TextFormWizardDocumentoNuevo")
        Me.chkClonarColegiados.Text = ResourcesPool.GetString("TextClonarColegiadosYEncargantes")
        Me.chkSuperficies.Text = ResourcesPool.GetString("TextClonarSuperficiesUltimas")
        Me.WinLabelTramite.ResourceKeyForText = "TextVacio"
        Me.rbtTipoEstructuraNoGuiada.ResourceKeyForText = "TextEstructuraDocumentalModalidadPresentacionNoGuiada"
        Me.rbtTipoEstructuraGuiada.ResourceKeyForText = "TextEstructuraDocumentalModalidadPresentacionGuiada"
        Me.WinLabeltipoestructura.ResourceKeyForText = "TextVacio"
        Me.picHelp.ResourceKeyForImage = "imgHelp16"
        Me.picHelpClaves.ResourceKeyForImage = "imgHelp16"
        Me.WinPictureFase.ResourceKeyForImage = "imgiconovacio"
        Me.ResourceKeyForText = "Textvacio"
        Me.labelGrupoRaiz1.ResourceKeyForText = "TextVacio"

    End Sub
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        MyBase.ChangeLanguage(oMultiLanguage)

    End Sub


#End Region


#Region "Public Events"
    ' Sucesos que permiten gestionar la navegación
    Public Event DisableNext() Implements Generic.UtilityForms.IWizardable.DisableNext
    Public Event DisablePrevious() Implements Generic.UtilityForms.IWizardable.DisablePrevious
    Public Event EnableNext() Implements Generic.UtilityForms.IWizardable.EnableNext
    Public Event EnablePrevious() Implements Generic.UtilityForms.IWizardable.EnablePrevious
    Public Event DisableFinish() Implements Generic.UtilityForms.IWizardable.DisableFinish
    Public Event EnableFinish() Implements Generic.UtilityForms.IWizardable.EnableFinish
    Public Event GoToPanel(ByVal iPanel As Integer) Implements Generic.UtilityForms.IWizardable.GoToPanel         ' Ir a panel concreto
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard   ' Permite cerrar el Wizard
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion ' Permite acceder al sistema tras cerrar la ventana

#End Region

#Region "Public Methods"
    ' Cambiar la visibilidad del panel
    Public Function ChangeVisibility(ByVal bVisible As Boolean) Implements Generic.UtilityForms.IWizardable.ChangeVisibility
        ' The panel is shown or hidden through the base control. Errors are logged once and
        ' rethrown as LogSavedException, the pattern every method here follows, so callers do not
        ' log them again.
        Try
            If bVisible Then
                MyBase.Show()
            Else
                MyBase.Hide()
            End If
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ' Comprobar los datos del panel.
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements Generic.UtilityForms.IWizardable.GetNextPanel
        ' Panel 3 is returned only when ComprobarDatos passes. Otherwise the function ends without
        ' a Return and yields 0, the Integer default, as the next panel.
        Try
            If ComprobarDatos() <> False Then
                Return 3
            End If
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ' Obtener el anterior panel
    Public Function GetPreviousPanel() As Integer Implements Generic.UtilityForms.IWizardable.GetPreviousPanel
        ' Marks the backward move before returning panel 1, so a later GetUserChoice keeps the
        ' DocumentosCrear table already saved rather than overwriting it.
        Try
            m_bVolviendoAtras = True
            Return 1
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ' Obtener el nombre del panel
    Public Function GetName() As String Implements Generic.UtilityForms.IWizardable.GetName
        Try
            Return ResourcesPool.GetString("TextSeleccionarTipoDocumentacion")
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Private methods"

#Region "Comprobacion de daatos"

    ''' <summary>
    ''' Validates every document row, then asks up to three questions in order, each only if
    ''' everything before it passed. The first is the administration-agreement warning, the second
    ''' selects the modified rows that need an administration requirement, and the third is the
    ''' general confirmation. Any row with a web-procedure URL shows its links and makes the
    ''' function return False, so such rows keep the wizard on this panel.
    ''' </summary>
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Dim oRow As DataRow
        Dim ibucle As Integer
        Dim bContinuar As Boolean = True
        'Variable para gestionar los enlaces de trabajos web es especificado en paso1
        Dim sEnlaces As String
        ' Cleared per row when a mandatory-type rule fails, so the not-enabled checks on columns 7
        ' and 6 that follow add no second message for the same row.
        Dim bEstadoCorrecto As Boolean = True

        Try

            ' Starts from cell (0,0), so when no check fails the current cell stays there; each
            ' failure moves it to the processing-type cell of the failing row.
            grid.CurrentCell.MoveTo(0, 0)
            For ibucle = 0 To m_dTableDocumentos.Rows.Count - 1
                bEstadoCorrecto = True
                ' Column 12 of the table holds the processing type chosen in the combo. Grid
                ' rows are one ahead of table rows because grid row 0 is the header.
                ' CARPETA_TORTAFEN (13) is the grid column where that combo is edited. The
                ' loop does not stop at the first problem: every failing row shows its own
                ' message, and the current cell ends on the last one.
                If m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) Is System.DBNull.Value Then
                    WinMsgForm.ShowError("Debes indicar tipo de tramitación para " & grid.Item(ibucle + 1, 5).Text)
                    grid.CurrentCell.MoveTo(ibucle + 1, CARPETA_TORTAFEN)
                    bContinuar = False
                End If
                ' Column 8, VisadoObligatorio in ColumnasTiposDocumentos, holds "1" when the type
                ' must be processed as visado, and any other chosen type is then rejected. An
                ' empty choice was already reported just above and is skipped here.
                If m_dTableDocumentos.Rows(ibucle)(8) = "1" Then
                    If Not m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) Is System.DBNull.Value Then
                        If (m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) <> tiposTramite.Visado) Then
                            WinMsgForm.ShowError("Para" & m_dTableDocumentos.Rows(ibucle)(4).ToString & " " & ResourcesPool.GetString("TextTramiteObligatorio") & " " & m_dTableDocumentos.Rows(ibucle)(5).ToString)
                            grid.CurrentCell.MoveTo(ibucle + 1, CARPETA_TORTAFEN)
                            bContinuar = False
                            bEstadoCorrecto = False
                        End If
                    End If
                End If

                ' Same rule for column 9, RegistroObligatorio in the enum, which demands
                ' tiposTramite.Registro.
                If m_dTableDocumentos.Rows(ibucle)(9) = "1" Then
                    If Not m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) Is System.DBNull.Value Then
                        If (m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) <> tiposTramite.Registro) Then
                            WinMsgForm.ShowError("Para" & m_dTableDocumentos.Rows(ibucle)(4).ToString & " " & ResourcesPool.GetString("TextTramiteObligatorio") & " " & m_dTableDocumentos.Rows(ibucle)(5).ToString)
                            grid.CurrentCell.MoveTo(ibucle + 1, CARPETA_TORTAFEN)
                            bContinuar = False
                            bEstadoCorrecto = False
                        End If
                    End If
                End If

                ' Column 7, ComplejidadRegistro in the enum, blocks registration. A null there
                ' fails whatever type was chosen, while "-" fails only when Registro was chosen;
                ' for example, "-" with Visado chosen passes this check.
                If bEstadoCorrecto AndAlso _
                    (m_dTableDocumentos.Rows(ibucle)(7) Is System.DBNull.Value OrElse _
                    (m_dTableDocumentos.Rows(ibucle)(7) = "-" AndAlso _
                    (Not m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) Is System.DBNull.Value) AndAlso _
                    (m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) = tiposTramite.Registro))) Then

                    WinMsgForm.ShowError("Trámite de " & ResourcesPool.GetString("TextRegistro").ToLower & " " & ResourcesPool.GetString("TextNo").ToLower & " habilitado para" & m_dTableDocumentos.Rows(ibucle)(4).ToString)
                    grid.CurrentCell.MoveTo(ibucle + 1, CARPETA_TORTAFEN)
                    bContinuar = False
                End If

                ' Mirror of the previous check: column 6, ComplejidadVisado in the enum, checked
                ' against tiposTramite.Visado.
                If bEstadoCorrecto AndAlso _
                    (m_dTableDocumentos.Rows(ibucle)(6) Is System.DBNull.Value OrElse _
                    (m_dTableDocumentos.Rows(ibucle)(6) = "-" AndAlso _
                    (Not m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) Is System.DBNull.Value) AndAlso _
                    (m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_VERIFICADO_OK_INDEX) = tiposTramite.Visado))) Then


                    WinMsgForm.ShowError("Trámite de visado " & ResourcesPool.GetString("TextNo").ToLower & " habilitado para" & m_dTableDocumentos.Rows(ibucle)(4).ToString)
                    grid.CurrentCell.MoveTo(ibucle + 1, CARPETA_TORTAFEN)
                    bContinuar = False
                End If

                ' Column 10 (PRESUPUESTO_INDEX, UrlTramiteWEb in the enum) holds a URL. Each
                ' non-blank one adds the document name without SUFIJOWEB and an HTML link with
                ' target _blank, all gathered in sEnlaces for FormInformacion.
                If Not m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_INDEX) Is System.DBNull.Value AndAlso m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_INDEX).trim <> "" Then
                    sEnlaces = sEnlaces & m_dTableDocumentos.Rows(ibucle)(4).replace(SUFIJOWEB, "") & ": " & "<br></br>" & ResourcesPool.GetString("TextMessageTramiteTraballoWeb") & "<a href=' " _
                                & m_dTableDocumentos.Rows(ibucle)(PRESUPUESTO_INDEX) & "' target='_blank'>enlace</a> <br></br><br></br>"
                End If


            Next

            ' SOLO convenio de administracion
            If bContinuar AndAlso m_bConvenioAdministracion _
                And (rbtTipoEstructuraNoGuiada.Checked Or m_iTipoEstructura = 1) Then
                ' Reached only under the administration agreement when No guiada is checked or the
                ' TipoEstructura parameter is 1; answering No stops the step.
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageEstructuraNoGuiadaNoPermitidadAdministracion") & " ¿Continuar?", MessageBoxButtons.YesNo) = DialogResult.No Then
                    bContinuar = False
                End If
            End If

            'Pregunta que sirve para seleccionar los trabajos modificados o con
            'correción surtancial sin trámite a los que hay que crear y levar el requerimiento
            If bContinuar Then
                'preguntamos o no , ponemos valor 1 o 0 en la columna del datatable Requerido_Administracion
                If Not m_dTableDocumentos.Columns.Contains("Requerido_Administracion") Then
                    ' Requerido_Administracion is added on the first validation and reset to 0 on
                    ' every pass, so a choice from an earlier attempt never carries into the next
                    ' one.
                    m_dTableDocumentos.Columns.Add("Requerido_Administracion")
                End If
                For Each oRow In m_dTableDocumentos.Rows
                    oRow("Requerido_Administracion") = 0
                Next
                ' y comprobamos si hay documentos modificados o corrección sustancial sin trámite 
                If m_dTableDocumentos.Select("([correccion sustancial]=1 OR [correccion basica]=1) and tramite=0 ").Length > 0 Then
                    ' The selection form works on a copy holding only rows with a correction flag
                    ' and tramite=0. DataTable expressions treat a null flag as not equal to 1, so
                    ' new documents are left out; for example, a row with correccion basica=1 and
                    ' tramite=0 is offered.
                    Dim copiadatable As DataTable = m_dTableDocumentos.Select("([correccion sustancial]=1 OR [correccion basica]=1) and tramite=0 ").CopyToDataTable
                    Dim formseleccion As New FormSeleccionElementos(copiadatable, False, ResourcesPool.GetString("TextPreguntaTrabajosModificadosConRequerimientoAdministracion"), New String() {"Requerido_Administracion"})
                    formseleccion.ChangeLanguage(ResourcesPool.Manager)
                    formseleccion.ColumnasVisibles = New String() {"    ", "Requerido_Administracion"}
                    formseleccion.Height = 300
                    formseleccion.Width = 750
                    formseleccion.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
                    formseleccion.StartPosition = FormStartPosition.CenterParent

                    ' The grid is rebound to m_dTableDocumentos, which now carries the
                    ' Requerido_Administracion column, before the modal form opens.
                    DiseñoGrid()
                    If formseleccion.ShowDialog = DialogResult.OK Then
                        For Each oRow In m_dTableDocumentos.Rows
                            ' Choices come back by matching id_tipo_documento_titulo between the
                            ' copy and the original. Rows marked 1 in the copy get 1 here and
                            ' every other row keeps the 0 set above; cancelling the form stops the
                            ' step instead.
                            If copiadatable.Select(("id_tipo_documento_titulo=" & oRow("id_tipo_documento_titulo")) & " And Requerido_Administracion=1").Length > 0 Then
                                oRow("Requerido_Administracion") = 1
                            End If
                        Next
                    Else
                        bContinuar = False
                    End If
                    formseleccion.Dispose()
                End If

            End If


            ' Showing the links always ends the step with False. A document with a web-procedure
            ' URL therefore never lets this validation pass.
            If bContinuar AndAlso sEnlaces <> "" Then
                DiseñoGrid()
                bContinuar = False
                Dim oInfoForm As FormInformacion = New FormInformacion("Informacion", sEnlaces)
                oInfoForm.ShowCancel = False
                oInfoForm.ShowCheck = False
                oInfoForm.Height = 500
                oInfoForm.ChangeColor()
                oInfoForm.ChangeLanguage(ResourcesPool.Manager)
                oInfoForm.ShowDialog()
                oInfoForm.Dispose()
            End If

            ' Skipped when m_bModoTrabajosConComunicacionEncomendaInexistente is true. Otherwise
            ' MensajeConfirmacionAsistenteNuevoTrabajo decides the result, given the thematic
            ' group, the procedure label, the documents, the catalog and the No guiada choice.
            If bContinuar And Not m_bModoTrabajosConComunicacionEncomendaInexistente Then
                DiseñoGrid()
                ' Mostrar la información del trabajo
                bContinuar = MensajeConfirmacionAsistenteNuevoTrabajo(m_iIdGrupoTematico, Me.WinLabelTramite.Text, m_dTableDocumentos, m_dSetTipos, Me.rbtTipoEstructuraNoGuiada.Checked)

                ' Runs whatever the confirmation answered and only when the table exists.
                ' AcceptChanges leaves it with no rows and no pending changes.
                If Not m_dSetDatos.Tables("colegiados") Is Nothing Then
                    m_dSetDatos.Tables("colegiados").Clear()
                    m_dSetDatos.Tables("colegiados").AcceptChanges()
                End If
            End If

            Return bContinuar
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

#End Region

#Region "Eventos y controles del grid"

    ''' <summary>
    ''' Writes this panel's results into hChoices. DOCUMENTONUEVOPANELPREVIO becomes 2, so a later
    ''' SetUserChoice on this panel skips its reload. DocumentosCrear in m_dSetDatos is replaced
    ''' only while moving forward.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.GetUserChoice
        Dim oRow As DataRow 'Que hay que hacer ? GUARDAR DATOS DEL PANEL
        Try
            Try
                hChoices.Item("DOCUMENTONUEVOPANELPREVIO") = 2

                'Se inicializa aqui m_dTableDocumentos para no llevarla dentro del set datos.

                If Not m_bVolviendoAtras Then
                    ' The name is set before Copy because the copy keeps it, which is how the
                    ' stored table is found and removed on the next pass.
                    m_dTableDocumentos.TableName = "DocumentosCrear"
                    ' Each pass replaces the stored copy with the current grid data. The
                    ' stored table is a snapshot, not the bound one.
                    If m_dSetDatos.Tables.Contains("DocumentosCrear") Then
                        m_dSetDatos.Tables.Remove("DocumentosCrear")
                    End If
                    m_dSetDatos.Tables.Add(m_dTableDocumentos.Copy)
                End If
                hChoices.Item("DOCUMENTOESTRUCTURADOCUMENTALNOGUIADA") = rbtTipoEstructuraNoGuiada.Checked
                ' Final value per row: 1 when the TipoEstructura parameter is 1 and 0
                ' otherwise, as built in
                ' ConstruirLabelYDatatableTrabajosquePermitenVariasModalidadesPresentacion,
                ' and set to 2 whenever No
                ' guiada is checked. The 2 wins because it is applied last. Example: parameter
                ' 2 with No guiada gives 2, while parameter 2 with Guiada keeps the initial 0.
                For Each oRow In m_dTableModalidadGuia.Rows
                    If m_iTipoEstructura = 1 Then
                        oRow("Estructura_Documental_No_guiada") = 1
                    Else
                        oRow("Estructura_Documental_No_guiada") = 0
                    End If
                    If rbtTipoEstructuraNoGuiada.Checked Then
                        oRow("Estructura_Documental_No_guiada") = 2
                    End If
                Next
                ' Attached by reference, not copied as DocumentosCrear is, so later edits to the
                ' rows of this same object still reach m_dSetDatos.
                If Not m_dSetDatos.Tables.Contains(m_dTableModalidadGuia.TableName) Then
                    m_dSetDatos.Tables.Add(m_dTableModalidadGuia)
                End If


                hChoices.Item("DOCUMENTONUEVODATOS") = m_dSetDatos

                hChoices.Item("DOCUMENTONUEVOCOPIARCOLEGIADOS") = Me.chkClonarColegiados.Checked

                ' The two mode flags are read back from hChoices after writing, so they follow
                ' whatever the wizard holds at that point.
                m_bModoComunicacionEncomenda = hChoices.Item("DOCUMENTOMODOCOMUNICACIONENCOMENDA")
                m_bModoTrabajosConComunicacionEncomendaInexistente = hChoices.Item("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA")


            Catch exc As LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reloads everything only when hChoices says the previous panel was 1. Any other value, such
    ''' as the 2 that GetUserChoice writes, keeps the loaded state and only refreshes the tooltips
    ''' and navigation buttons. Finally restores the cursor even when loading fails.
    ''' </summary>
    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.SetUserChoice
        Dim cache As CacheBDCliente = New CacheBDCliente()
        Dim sTipoEstructura As String
        Try
            Try
                'Labels de ayuda al usuario para determinados elementos

                ConfigurarToolTip()
                If hChoices("DOCUMENTONUEVOPANELPREVIO") = 1 Then
                    Cursor = Cursors.WaitCursor
                    m_bVolviendoAtras = False

                    ' The per-phase cache of creatable types starts empty on each reload, so lists
                    ' fetched for an earlier expediente are not reused.
                    m_oIdsTiposDocumentosCreablesPorFase = New Hashtable
                    m_iIdExpediente = CType(hChoices("DOCUMENTONUEVOEXPEDIENTE"), Integer)
                    m_dSetTipos = CType(hChoices("DOCUMENTONUEVOTIPOS"), DataSet)
                    m_dSetDatos = CType(hChoices("DOCUMENTONUEVODATOS"), DataSet)
                    m_bModoComunicacionEncomenda = CType(hChoices("DOCUMENTOMODOCOMUNICACIONENCOMENDA"), Boolean)
                    m_bModoTrabajosConComunicacionEncomendaInexistente = CType(hChoices("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA"), Boolean)
                    m_iIdGrupoTematico = CType(hChoices("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"), Integer)
                    m_iIdTipoTramiteMunicipal = CType(hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"), Integer)
                    m_iIdFase = CType(hChoices("DOCUMENTONUEVOIDTIPOFASE"), Integer)
                    m_dTableDocumentos = CType(hChoices("DOCUMENTOSSELECCIONADOS"), DataTable)

                    'Esta columna solo se usa en este panel y debe ser borrada al deseleccionar el documento principal del árbol
                    If m_dTableDocumentos.Columns.Contains("color") Then
                        m_dTableDocumentos.Columns.Remove("color")
                    End If

                    ' siempre se va a usar el tipo de estructura que se establga en el DB2001
                    sTipoEstructura = CType(cache.DameValorDeAtributo("TipoEstructura"), String)


                    ' Only "1" or "2" from the cached TipoEstructura attribute change
                    ' m_iTipoEstructura. Any other value keeps the current one, which is 0 on the
                    ' first load.
                    If sTipoEstructura = "2" Or sTipoEstructura = "1" Then
                        m_iTipoEstructura = CType(sTipoEstructura, Byte)
                    End If
                    ' The Guiada handler is detached while the button is set, so this assignment
                    ' does not call GenerarArbol before the documents, the title type and the grid
                    ' are in place.
                    RemoveHandler rbtTipoEstructuraGuiada.CheckedChanged, AddressOf rbtTipoEstructuraGuiada_CheckedChanged
                    rbtTipoEstructuraGuiada.Checked = True
                    AddHandler rbtTipoEstructuraGuiada.CheckedChanged, AddressOf rbtTipoEstructuraGuiada_CheckedChanged
                    ' la carga del formulario debe ser despues de asignar el estado del radiobutton
                    ConstruirLabelYDatatableTrabajosquePermitenVariasModalidadesPresentacion()

                    m_sSubfase = CType(hChoices("DOCUMENTONUEVOTIPOSUBFASE"), String)
                    m_bEsPrimerDocumento = IIf(hChoices("DOCUMENTONUEVOPRIMERDOCUMENTO") = 1, True, False)
                    m_bEsPosibleModificacion = IIf(hChoices("DOCUMENTONUEVONUEVADOC") = 0, True, False)

                    m_iIdDocumentoSeleccionadoModificar = -1    'Inicializamos 
                    m_iIdTituloCambiar = CType(hChoices("DOCUMENTONUEVOIDTITULOACAMBIAR"), Integer)

                    ' With a municipal procedure type other than indistinta the label reads
                    ' GroupName > ProcedureName; otherwise it shows the thematic group alone.
                    If hChoices("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL") <> tiposAutorizacionMunicipal.indistinta Then
                        WinLabelTramite.Text = hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO") & " > " & hChoices("DOCUMENTONUEVOTIPOTRAMITEMUNICIPAL")
                    Else
                        WinLabelTramite.Text = hChoices("DOCUMENTONUEVOTIPOGRUPOTEMATICO")
                    End If

                    labelGrupoRaiz1.Text = CType(hChoices("DOCUMENTONUEVOTIPOGRUPOPRINCIPAL"), String)


                    ' Expects a ConvenioAdministracion table with at least one row. Its first
                    ' cell, cast to Boolean, can only raise the flag here, never lower it.
                    If CType(m_dSetDatos.Tables("ConvenioAdministracion").Rows(0)(0), Boolean) Then
                        m_bConvenioAdministracion = True
                    End If

                    ' CargarGrid must come first, because EstablecerPropiedadesFormulario reads
                    ' title ids from the bound grid's first rows.
                    CargarGrid()

                    'Despues de cargar el grid
                    EstablecerPropiedadesFormulario()

                    Cursor = Cursors.Default

                End If
                ' Previous and Finish are enabled on every entry. Next is enabled, and Finish
                ' disabled, only when m_bModoTrabajosConComunicacionEncomendaInexistente is true
                ' and chkClonarColegiados is checked, the same pairing
                ' chkClonarColegiados_CheckedChanged keeps.
                RaiseEvent EnableFinish()
                RaiseEvent EnablePrevious()

                If Me.m_bModoTrabajosConComunicacionEncomendaInexistente And Me.chkClonarColegiados.Checked Then
                    RaiseEvent EnableNext()
                    RaiseEvent DisableFinish()
                Else
                    RaiseEvent DisableNext()
                End If

            Catch exc As LogSavedException
                Throw exc
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Styles cells as they are painted without changing data; row 0 is the header and is never
    ''' touched. Column 5, the document name, is drawn as a link, with the expanded icon on the
    ''' selected title type and the collapsed icon on the others.
    ''' </summary>
    Friend Sub GridPrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles grid.PrepareViewStyleInfo
        Try
            If e.RowIndex > 0 AndAlso e.ColIndex = 5 Then
                e.Style.TextColor = Color.FromArgb(0, 102, 154)
                e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                If grid.Item(e.RowIndex, 1).Text = m_iIdTipoDocumentoTituloSeleccionado Then
                    e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoDesplegado")
                Else
                    e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoDesplegar")
                End If
            End If

            ' Orange marks column 13, the processing-type cell that the validation messages move
            ' to.
            If e.RowIndex > 0 AndAlso e.ColIndex = CARPETA_TORTAFEN Then
                e.Style.BackColor = Color.FromArgb(252, 221, 180)
            End If

            ' Columns 15 to 17 hold the new-document, substantial-correction and basic-correction
            ' flags and share a pale background.
            If e.RowIndex > 0 AndAlso (e.ColIndex >= 15 And e.ColIndex <= 17) Then
                e.Style.BackColor = Color.FromArgb(244, 250, 250)
            End If

            ' A row with "1" in grid column 12, SoloModificados by the one-column offset, cannot
            ' take the new-document flag. A row with "0" there cannot take either correction flag,
            ' matching what CargarGrid presets.
            If e.RowIndex >= 1 AndAlso e.ColIndex = 15 Then
                If grid.Item(e.RowIndex, 12).Text = "1" Then
                    e.Style.Enabled = False
                End If
            End If

            If (e.RowIndex >= 1 AndAlso e.ColIndex = 17) Or (e.RowIndex >= 1 AndAlso e.ColIndex = 16) Then
                If grid.Item(e.RowIndex, 12).Text = "0" Then
                    e.Style.Enabled = False
                End If
            End If
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Both tooltips stay up for 30000 ms, thirty seconds. Errors while setting them are swallowed,
    ''' so a tooltip problem does not stop the panel from loading.
    ''' </summary>
    Private Sub ConfigurarToolTip()
        Try

            ToolTipPaso2.SetToolTip(picHelp, ResourcesPool.GetString("TextAyudaFirma"))
            ToolTipPaso2.AutoPopDelay = 30000
            ToolTipPaso2.Active = True

            ToolTipPaso3.SetToolTip(picHelpClaves, ResourcesPool.GetString("TextinfoTooltipClavesnombrearchivos"))
            ToolTipPaso3.AutoPopDelay = 30000
            ToolTipPaso3.Active = True
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Needs a bound grid with at least one row. The tree starts on the title type of grid row 1,
    ''' and a correction flag in column 16 or 17 of that row makes its folders teal. When that id is
    ''' 219 and there are more rows, row 2's id is used instead; an id of 0 leaves the tree undrawn.
    ''' </summary>
    Private Sub EstablecerPropiedadesFormulario()
        Try
            EstablecerPropiedadesIniciales()
            m_iIdTipoDocumentoTituloSeleccionado = grid.Item(1, 1).Text

            If grid.Item(1, 17).Text = "1" Or grid.Item(1, 16).Text = "1" Then
                m_bTipoDocumentoTituloSeleccionadoEsModificado = True
            End If

            If m_iIdTipoDocumentoTituloSeleccionado = 219 AndAlso grid.Binder.RecordCount > 1 Then
                m_iIdTipoDocumentoTituloSeleccionado = grid.Item(2, 1).Text
            End If


            If m_iIdTipoDocumentoTituloSeleccionado <> 0 Then
                GenerarArbol()
            End If

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: each control is placed from the Top and Height of the one above it, from
    ''' labelGrupoRaiz1 through WinPictureFase, the grid, the structure label and group box down to
    ''' the tree. The loading circle covers the tree at the same size. The image list is rebuilt
    ''' first because the tree takes it as its ImageList.
    ''' </summary>
    Private Sub EstablecerPropiedadesIniciales()
        Try
            InicializarImageList()
            treeCarpetas.Visible = False
            CargarImagenSegunGrupoTematico()
            labelGrupoRaiz1.ForeColor = Color.Black

            WinPictureFase.Left = grid.Left + 4
            WinPictureFase.Top = Me.labelGrupoRaiz1.Top + Me.labelGrupoRaiz1.Height + 1

            'Calculos para la posicion de los controles.
            grid.Height = 120
            grid.Top = WinPictureFase.Top + WinPictureFase.Height
            ' Grid width leaves a 12-pixel margin; the tree and the loading circle copy this width
            ' further down.
            grid.Width = (Me.Width - 12)

            treeCarpetas.Height = 346
            LoadingCircleCargaArbol.Height = Me.treeCarpetas.Height

            WinLabelTramite.Left = (grid.Left + Me.WinPictureFase.Width + 6)
            WinLabelTramite.Width = (grid.Width - 20 - Me.WinPictureFase.Width - 6)

            Me.WinLabelTramite.Top = Me.WinPictureFase.Top + 6
            Me.WinLabelTramite.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)

            ' Both help icons sit 28 pixels from the right edge; picHelpClaves also takes the
            ' tree's header colour and row height so it lines up with the header row.
            Me.picHelp.Left = Me.Width - 28
            Me.picHelp.Top = Me.WinLabelTramite.Top - 3

            Me.WinLabeltipoestructura.Top = Me.grid.Top + Me.grid.Height + 6
            Me.WinLabeltipoestructura.Left = Me.grid.Left
            Me.WinLabeltipoestructura.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)

            '  grupobox tipoestructura
            Me.GroupBoxTipoEstructura.Top = Me.grid.Top + Me.grid.Height - 3
            Me.GroupBoxTipoEstructura.Left = WinLabeltipoestructura.Left + WinLabeltipoestructura.Width + 2
            Me.GroupBoxTipoEstructura.Height = 32

            Me.rbtTipoEstructuraGuiada.Top = 7
            Me.rbtTipoEstructuraNoGuiada.Top = 7


            '*******************************************
            Me.treeCarpetas.Nodes.Clear()
            'Filas
            Me.treeCarpetas.Width = Me.grid.Width
            Me.LoadingCircleCargaArbol.Width = Me.treeCarpetas.Width

            'Columnas 
            Me.treeCarpetas.Left = Me.grid.Left + 9
            Me.treeCarpetas.Top = Me.grid.Top + Me.grid.Height + Me.GroupBoxTipoEstructura.Height
            Me.LoadingCircleCargaArbol.Top = Me.treeCarpetas.Top
            Me.treeCarpetas.Columns.Clear()
            Me.treeCarpetas.ImageList = Me.ImageListIconos
            Me.treeCarpetas.Scrollable = True

            ContainerListViewCarpetas = Nothing
            ContainerListViewCarpetas = Me.treeCarpetas

            ContainerListViewCarpetas.CheckBoxes = False
            ContainerListViewCarpetas.ImageList = Me.ImageListIconos
            ContainerListViewCarpetas.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ContainerListViewCarpetas.BorderVisible = False
            ContainerListViewCarpetas.GridLinesTree = True
            ContainerListViewCarpetas.RowHeight = 17
            ContainerListViewCarpetas.RowSelectColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ContainerListViewCarpetas.VisualStyles = False
            ContainerListViewCarpetas.ColumnHeaderTipoBoton = False
            ContainerListViewCarpetas.ColumnHeaderColor = Color.FromArgb(240, 240, 240)

            'Informacion sobre las claves de los enlaces a los documentos
            picHelpClaves.Top = treeCarpetas.Top + 3
            picHelpClaves.BackColor = Me.treeCarpetas.ColumnHeaderColor
            picHelpClaves.Left = Me.Width - 28
            picHelpClaves.Width = 19
            picHelpClaves.Height = treeCarpetas.RowHeight

            ' The two checkboxes end hidden in both branches. Only outside that mode is
            ' chkClonarColegiados also unchecked, which GetUserChoice then reports as
            ' DOCUMENTONUEVOCOPIARCOLEGIADOS.
            If m_bModoTrabajosConComunicacionEncomendaInexistente Then

                Me.chkSuperficies.AutoSize = True
                chkClonarColegiados.AutoSize = True
                chkClonarColegiados.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                chkClonarColegiados.Visible = False
                chkSuperficies.Visible = False

            Else
                chkClonarColegiados.Visible = False
                chkClonarColegiados.Checked = False
                chkClonarColegiados.Checked = False
                chkSuperficies.Visible = False
            End If


            m_bPopUpModificacionesMostrado = False
            'Si ya existe el panel arriba a la derecha de la macha donde están las 
            'carpetas debemos eliminar el nuevo label que se ha creado.
            EliminarLabelNota()
            WinLabelTramite.ForeColor = Color.Gray
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the creatable type ids for the current phase from the server component and caches
    ''' the ArrayList per phase in m_oIdsTiposDocumentosCreablesPorFase. It then loads those
    ''' Tipos_Documentos rows and draws the tree of the first one.
    ''' </summary>
    Private Sub CargarDocumentos()
        Dim oDoc As SolteVan.ComponentesDeServidor.registroDocumental.Documento
        Dim Datos As DataSet = New DataSet
        Dim dt As DataTable
        Dim oArray, oArrayFirmas, oArrayFirmasOpc As ArrayList
        Dim sIN As String
        Dim Valor As Integer

        Try
            oDoc = New SolteVan.ComponentesDeServidor.registroDocumental.Documento
            Application.DoEvents()
            'Obtenemos los tipos_documentos validos+ otros
            If m_oIdsTiposDocumentosCreablesPorFase(m_iIdFase) Is Nothing Then
                oArrayFirmas = New ArrayList()
                oArrayFirmasOpc = New ArrayList()
                oArray = oDoc.GetTiposDocumentosCreables(m_iIdExpediente, m_iIdGrupoTematico, m_iIdFase, ResourcesPool.ActualLanguage, m_sSubfase, oArrayFirmas, oArrayFirmasOpc)
                m_oIdsTiposDocumentosCreablesPorFase(m_iIdFase) = oArray
            Else
                oArray = m_oIdsTiposDocumentosCreablesPorFase(m_iIdFase)
            End If
            'Los llevamos al formato "(i,j,k....)"
            sIN = "("
            For Each Valor In oArray

                sIN = sIN & Valor & ", "
            Next
            ' Example: ids {3, 7} give "(3, 7, ", and cutting at the last ", " before closing
            ' leaves "(3, 7)". At least one id is needed: with none, LastIndexOf returns -1 and
            ' Substring throws, which the catch logs.
            sIN = sIN.Substring(0, sIN.LastIndexOf(", ")) & ")"

            Datos = oDoc.GetTiposDocumentos(sIN)
            dt = Datos.Tables("Tipos_Documentos").Copy
            dt.Columns(0).ColumnName = "Id_Tipo_Documento_Titulo"

            MuestraLoading()
            ' The first returned row picks the title type whose tree is drawn, so an empty result
            ' throws here.
            m_iIdTipoDocumentoTituloSeleccionado = dt.Rows(0)("Id_Tipo_Documento_Titulo") 'Id_tipo_documento_titulo
            GenerarArbol()

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Draws the legend below the tree as labels named labelNota_, which is how EliminarLabelNota
    ''' finds them. It draws a row of one coloured label per colour used, a line of key: value pairs
    ''' and an optional signature-policy note. Each row is laid out from a left position and then
    ''' shifted to end 4 pixels before the tree's right edge.
    ''' </summary>
    Private Sub CrearLabelNota(ByVal oColoresUsados As ArrayList, ByVal oFunciones As List(Of KeyValuePair(Of String, String)), ByVal bIncluirLabelPoliticaFirma As Boolean)
        Dim ctrlPadre As Control
        Dim oLabel As Label
        Dim oFont = Me.m_FontNormal
        Dim oColor As Color
        Dim iLeft As Integer
        Dim iTop As Integer
        Dim iRight As Integer
        Dim sTexto As String

        Try
            EliminarLabelNota()

            'Coloreamos los labels dependiendo de los colores que nos pasamos
            iLeft = 0
            iTop = treeCarpetas.Location.Y + treeCarpetas.Size.Height + 2

            If Not oColoresUsados Is Nothing AndAlso oColoresUsados.Count > 0 Then
                ' Labels go left to right. A black " | " separator precedes a label only once
                ' iLeft has passed the tree's left, which the first label never has, since iLeft
                ' starts at 0.
                For Each oColor In oColoresUsados
                    If iLeft > treeCarpetas.Location.X Then
                        oLabel = New Label()
                        oLabel.Location = New Point(iLeft, iTop)
                        oLabel.AutoSize = True
                        oLabel.Font = oFont
                        oLabel.ForeColor = Color.Black
                        oLabel.Text = " | "
                        oLabel.Name = "labelNota_" & iLeft
                        Me.Controls.Add(oLabel)

                        iLeft += oLabel.Size.Width
                    End If

                    oLabel = New Label()
                    oLabel.Location = New Point(iLeft, iTop)
                    oLabel.AutoSize = True
                    oLabel.Font = oFont
                    oLabel.ForeColor = oColor
                    oLabel.Name = "labelNota_" & oColor.Name
                    Me.Controls.Add(oLabel)

                    ' The colour picks the legend text: teal, black in bold and blue are the three
                    ' folder colours. Any other colour gets a label with no text.
                    Select Case oColor
                        Case COLOR_CARPETA_OBLIGATORIA_ARCHIVO_NO_REQUERIDO
                            oLabel.Text = ResourcesPool.GetString("TextCarpetaObligatoriaSinArchivos")
                            oLabel.Font = m_FontNormal
                        Case COLOR_CARPETA_OBLIGATORIA_ARCHIVO_REQUERIDO
                            oLabel.Text = ResourcesPool.GetString("TextCarpetaObligatoriaConArchivos")
                            oLabel.Font = m_FontBold
                        Case COLOR_CARPETA_OPCIONAL
                            oLabel.Text = ResourcesPool.GetString("TextCarpetaOpcional")
                            oLabel.Font = m_FontNormal
                    End Select

                    iLeft += oLabel.Size.Width
                Next

                ' The next legend line starts below the last coloured label.
                iTop = oLabel.Location.Y + oLabel.Size.Height

                ' Si tiene más de una línea los vuelve a colocar
                iRight = treeCarpetas.Location.X + treeCarpetas.Size.Width - iLeft - 4
                ' Example of the shift: a tree at X 9 with width 600 has its right edge at 609. If
                ' the labels end at iLeft 300, iRight is 609 - 300 - 4 = 305, and every label
                ' moves 305 pixels right, so the row ends at 605.
                For Each ctrlPadre In Me.Controls
                    If ctrlPadre.Name.StartsWith("labelNota_") Then
                        oLabel = CType(ctrlPadre, Label)
                        oLabel.Location = New Point(oLabel.Location.X + iRight, oLabel.Location.Y)
                    End If
                Next
            End If

            iLeft = treeCarpetas.Location.X
            If Not oFunciones Is Nothing AndAlso oFunciones.Count > 0 Then
                'Mostrar solo trabajos guiados
                sTexto = ""
                ' Example: pairs (A, 1) and (B, 2) give "A: 1 | B: 2 | ", and cutting at the last
                ' " | " leaves "A: 1 | B: 2".
                For Each oFuncion In oFunciones
                    sTexto += oFuncion.Key & ": " & oFuncion.Value & " | "
                Next
                sTexto = sTexto.Substring(0, sTexto.LastIndexOf(" | "))

                oLabel = New Label()
                oLabel.Location = New Point(iLeft, iTop)
                oLabel.AutoSize = True
                oLabel.Font = oFont
                oLabel.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                oLabel.Text = sTexto
                oLabel.Name = "labelNota_Funciones"
                Me.Controls.Add(oLabel)

                ' Si tiene más de una línea los vuelve a colocar
                iTop = oLabel.Location.Y + oLabel.Size.Height
                ' The line is right-aligned: iRight is the gap between its right end and a point 4
                ' pixels before the tree's right edge, and the label moves by that gap.
                oLabel.RightToLeft = RightToLeft.Yes
                iRight = treeCarpetas.Location.X + treeCarpetas.Size.Width - (oLabel.Location.X + oLabel.Size.Width) - 4
                oLabel.Location = New Point(oLabel.Location.X + iRight, oLabel.Location.Y)

            End If

            iLeft = treeCarpetas.Location.X

            ' The two policy labels start 10 pixels in from the tree's left and are then moved
            ' together, so that the second ends 4 pixels before the tree's right edge.
            If bIncluirLabelPoliticaFirma Then
                ' hay que incluir la cadena " (*) Política de firma"
                oLabel = New Label()
                oLabel.Location = New Point(iLeft + 10, iTop)
                oLabel.AutoSize = True
                oLabel.Font = oFont
                oLabel.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                oLabel.Text = "(*) "
                oLabel.Name = "labelNota_PoliticaFirma1"
                Me.Controls.Add(oLabel)
                oLabel.RightToLeft = RightToLeft.Yes
                iLeft += oLabel.Size.Width

                oLabel = New Label()
                oLabel.Location = New Point(iLeft, iTop)
                oLabel.AutoSize = True
                oLabel.Font = oFont
                oLabel.ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
                oLabel.Text = ResourcesPool.GetString("TextPoliticaFirma")
                oLabel.Name = "labelNota_PoliticaFirma2"
                Me.Controls.Add(oLabel)
                oLabel.RightToLeft = RightToLeft.Yes

                ' Si tiene más de una línea los vuelve a colocar
                iRight = treeCarpetas.Location.X + treeCarpetas.Size.Width - (oLabel.Location.X + oLabel.Size.Width) - 4
                For Each ctrlPadre In Me.Controls
                    If ctrlPadre.Name.StartsWith("labelNota_PoliticaFirma") Then
                        oLabel = CType(ctrlPadre, Label)
                        oLabel.Location = New Point(oLabel.Location.X + iRight, oLabel.Location.Y)
                    End If
                Next
            End If

            ' DoEvents lets the new labels paint before control returns to the caller.
            Application.DoEvents()
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Removal happens in a second loop because taking controls out of Me.Controls while
    ''' enumerating it would change the collection under the For Each.
    ''' </summary>
    Private Sub EliminarLabelNota()
        Dim ctrlPadre As Control
        Dim ctrlsAEliminar As New ArrayList()

        Try
            For Each ctrlPadre In Me.Controls
                If ctrlPadre.Name.StartsWith("labelNota_") Then
                    ctrlsAEliminar.Add(ctrlPadre)
                End If
            Next

            For Each ctrlPadre In ctrlsAEliminar
                Me.Controls.Remove(ctrlPadre)
            Next
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Draws in treeCarpetas the folders of the title type selected in the grid: the documentation of its
    ''' current documentary groups (Tipos_Documentos_Grupos_Documentales without fecha_final), in Orden,
    ''' each under its parent documentation, with the name, colour and font each folder asks for; then the
    ''' note of the colours used. The loading circle covers the tree while it is built.
    ''' </summary>
    Private Sub GenerarArbol()
        Dim oColoresUsados As New ArrayList
        Dim oNodos As New Dictionary(Of Integer, WinControls.ListView.TreeListNode)
        Dim tNode As WinControls.ListView.TreeListNode
        Dim iIdGrupo As Integer
        Dim iIdDocumentacion As Integer
        Dim iIdPadre As Integer

        Try
            MuestraLoading()
            treeCarpetas.Nodes.Clear()

            ' Only groups with no fecha_final count, as in the modality check. A title type with
            ' two such groups gets the folders of both drawn, one group after the other.
            For Each dGrupo As DataRow In m_dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Select("fecha_final is null and id_tipo_documento=" & m_iIdTipoDocumentoTituloSeleccionado)
                iIdGrupo = CInt(dGrupo("Id_Grupo_Documental"))
                ' Sorted by Orden, so a parent listed before its child is already in oNodos when
                ' the child arrives. A child whose parent is absent, 0 or null goes to the root.
                ' oNodos spans all groups, so a parent from an earlier group also qualifies, and a
                ' repeated documentation id replaces the earlier entry.
                For Each dDoc As DataRow In m_dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select("Id_Grupo_Documental=" & iIdGrupo, "Orden")
                    iIdDocumentacion = CInt(dDoc("Id_Documentacion"))
                    tNode = New WinControls.ListView.TreeListNode(DameNombreDocumentacion(iIdDocumentacion, iIdGrupo, CByte(ResourcesPool.ActualLanguage)))
                    tNode.Tag = iIdDocumentacion
                    ' Also records the colour the first time it appears, which fixes the order of
                    ' the legend entries.
                    tNode.ForeColor = GetColorDeDocumentacionCarpeta(tNode, iIdDocumentacion, iIdGrupo, oColoresUsados)

                    iIdPadre = 0
                    ' A table without the Id_Documentacion_Padre column leaves iIdPadre at 0, so
                    ' every folder becomes a root node.
                    If dDoc.Table.Columns.Contains("Id_Documentacion_Padre") AndAlso Not dDoc("Id_Documentacion_Padre") Is DBNull.Value Then
                        iIdPadre = CInt(dDoc("Id_Documentacion_Padre"))
                    End If
                    If iIdPadre <> 0 AndAlso oNodos.ContainsKey(iIdPadre) Then
                        oNodos(iIdPadre).Nodes.Add(tNode)
                    Else
                        treeCarpetas.Nodes.Add(tNode)
                    End If
                    oNodos(iIdDocumentacion) = tNode
                Next
            Next

            ' The empty function list and False mean only the colour row of the legend is drawn
            ' from here.
            EliminarLabelNota()
            CrearLabelNota(oColoresUsados, New List(Of KeyValuePair(Of String, String)), False)
            OcultaLoading()

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' DoEvents before and after lets pending paints run, so the tree disappears and the spinning
    ''' circle shows before the synchronous tree build blocks the UI thread.
    ''' </summary>
    Private Sub MuestraLoading()
        Try
            System.Windows.Forms.Application.DoEvents()
            treeCarpetas.Visible = False
            If ContainerListViewCarpetas IsNot Nothing Then
                ContainerListViewCarpetas.Visible = False
            End If

            LoadingCircleCargaArbol.Active = True
            LoadingCircleCargaArbol.Visible = True
            System.Windows.Forms.Application.DoEvents()

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of MuestraLoading; GenerarArbol calls it after the nodes are filled, so the finished
    ''' tree appears at once.
    ''' </summary>
    Private Sub OcultaLoading()
        Try
            System.Windows.Forms.Application.DoEvents()
            treeCarpetas.Visible = True
            If ContainerListViewCarpetas IsNot Nothing Then
                ContainerListViewCarpetas.Visible = True
            End If

            LoadingCircleCargaArbol.Active = False
            LoadingCircleCargaArbol.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Order matters: InicializarImageList adds these in sequence, so the first fifteen entries
    ''' must match the index constants above. "cons_css_buzon_tortafen" appears twice;
    ''' IndexOfKey returns the first match, position 13.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = {"imgIconoCarpeta", _
                                                  "imgIconoDocumentoNuevo", _
                                                  "imgIconoExpediente", _
                                                  "imgIconoMemoria", _
                                                  "imgIconoMemoriaVerificadoKO", _
                                                  "imgIconoMemoriaVerificadoOK", _
                                                  "imgIconoOtroDocumento", _
                                                  "imgIconoPlano", _
                                                  "imgIconoPlanoVerificadoKO", _
                                                  "imgIconoPlanoVerificadoOK", _
                                                  "imgIconoPresupuesto", _
                                                  "imgIconoPresupuestoVerificadoKO", _
                                                  "imgIconoPresupuestoVerificadoOK", _
                                                  "cons_css_buzon_tortafen", _
                                                  "imgIconoVacio", _
                                                  "cons_css_anexos", _
                                                  "cons_css_buzon_tortafen", _
                                                  "cons_css_general_css", _
        "cons_dcom_anexos", _
        "cons_dcom_anexos_memoria", _
        "cons_dcom_buzon_tortafen", _
        "cons_deje_anexos", _
        "cons_deje_buzon_tortafen", _
        "cons_deje_general_dir_eje", _
        "cons_dobr_anexos", _
        "cons_dobr_buzon_tortafen", _
        "cons_dobr_general_dir_obra", _
        "cons_proy_anexos", _
        "cons_proy_anexos_memoria", _
        "cons_proy_buzon_tortafen", _
        "cons_proy_mediciones_presupuestos", _
        "cons_proy_memoria", _
        "cons_proy_planos", _
        "cons_proy_pliego_condiciones", _
        "cons_proy_proyectos_parciales", _
        "demo_css_anexos", _
        "demo_css_buzon_tortafen", _
        "demo_css_general_css", _
        "demo_deje_anexos", _
        "demo_deje_buzon_tortafen", _
        "demo_deje_general_dir_eje", _
        "demo_dobr_anexos", _
        "demo_dobr_buzon_tortafen", _
        "demo_dobr_general_dir_obra", _
        "demo_proy_anexos", _
        "demo_proy_anexos_memoria", _
        "demo_proy_buzon_tortafen", _
        "demo_proy_mediciones_presupuestos", _
        "demo_proy_memoria", _
        "demo_proy_planos", _
       "demo_proy_pliego_condiciones", _
       "lega_anexos", _
       "lega_anexos_memoria", _
       "lega_buzon_tortafen", _
       "lega_mediciones_presupuestos", _
       "lega_memoria", _
       "lega_planos", _
       "lega_pliego_condiciones", _
       "lega_proyectos_parciales", _
       "otro_anexos", _
       "otro_buzon_tortafen", _
       "otro_imgIconoOtroDocumento", _
       "urba_anejos_memoria", _
       "urba_anexos", _
       "urba_buzon_tortafen", _
       "urba_imgIconoOtroDocumento", _
       "urba_mediciones_presupuestos", _
       "urba_memoria", _
       "urba_planos", _
       "urba_pliego_condiciones"}

    ''' <summary>
    ''' Clears and refills ImageListIconos from oArrayRecursosImagenes, adding each bitmap under its
    ''' resource name so that IndexOfKey can find it. ColorDepth and ImageSize are set before any
    ''' image is added, because changing them on a filled ImageList empties it.
    ''' </summary>
    Private Sub InicializarImageList()
        Dim oImagen As Image
        Dim iContador As Integer

        Try
            ImageListIconos.ColorDepth = ColorDepth.Depth32Bit
            With ImageListIconos
                .Images.Clear()
                .ImageSize = New System.Drawing.Size(16, 16)

                For iContador = 0 To oArrayRecursosImagenes.Length - 1
                    oImagen = ResourcesPool.GetBitmap(oArrayRecursosImagenes(iContador))
                    .Images.Add(oArrayRecursosImagenes(iContador), oImagen)
                Next
            End With
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Folder name: the Nombre_Documentacion_SobreEscrito override for this documentation in this
    ''' group wins. When that is missing or null the Nombre from Tipos_Documentacion is used, and
    ''' with neither the result is Nothing.
    ''' </summary>
    Private Function DameNombreDocumentacion(ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Integer, ByVal iIdIdioma As Byte) As String
        Dim sNombre As String
        Dim sWhere As String
        Dim oArray As DataRow()

        Try
            sWhere = "Tipos_Grupos_Documentales_Documentacion.Id_documentacion=" & iIdDocumentacion.ToString & " And Tipos_Grupos_Documentales_Documentacion.id_grupo_documental=" & iIdGrupoDocumental.ToString

            oArray = m_dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sWhere)
            If oArray.Length > 0 AndAlso (Not oArray(0)("Nombre_Documentacion_SobreEscrito") Is System.DBNull.Value) Then
                sNombre = oArray(0)("Nombre_Documentacion_SobreEscrito")
            End If

            'Si no se ha encontrado el nombre sobreescrito, recuperamos el original
            If sNombre = "" Then
                ' The test is on the text, not on whether a row was found, so an override row
                ' whose text is empty also falls back to the original name.
                sWhere = "Tipos_Documentacion.Id_Documentacion = " + iIdDocumentacion.ToString
                oArray = m_dSetTipos.Tables("Tipos_Documentacion").Select(sWhere)

                If oArray.Length > 0 Then
                    sNombre = oArray(0)("Nombre")
                End If
            End If

            Return sNombre
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns "[+ver]" for any text that is neither Nothing nor empty, and an empty string
    ''' otherwise.
    ''' </summary>
    Private Function TruncarTextoControl(ByVal sTexto As String, ByVal oFuente As Font, ByVal iAnchoControl As Integer, ByVal oControlGrafico As Graphics) As String
        Dim oEndControlSize As SizeF
        Dim iNumCaracteres As Integer
        Dim iTamano As Integer
        Dim sTextoTruncado As String = String.Empty
        Try
            If Not sTexto Is Nothing Then
                If sTexto <> "" Then
                    sTextoTruncado = "[+ver]"
                End If
            End If
            Return sTextoTruncado
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Resource image index for a folder: the Recurso_Imagen key of its row, looked up in
    ''' ImageListIconos. Returns -1 when the group id is 0, when no row or key exists, or when the
    ''' key is not in the list. InicializarImageList must have run for any key to be found.
    ''' </summary>
    Private Function GetIndexRecursoImagenDeDocumentacionCarpeta(ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Integer) As Integer
        Dim sKey As String = ""
        Dim iIndex As Integer = -1
        Dim oRows As DataRow()

        Try
            ' The group id is read as a Boolean, so any nonzero id, negative ones included, runs
            ' the lookup.
            If iIdGrupoDocumental Then
                oRows = m_dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select("Id_Documentacion=" & iIdDocumentacion.ToString & " And Id_grupo_documental= " & iIdGrupoDocumental)
                If oRows.GetLength(0) > 0 AndAlso Not oRows(0)("Recurso_Imagen") Is System.DBNull.Value Then
                    sKey = oRows(0)("Recurso_Imagen")
                End If
            End If

            If sKey <> "" Then
                iIndex = ImageListIconos.Images.IndexOfKey(sKey)
            End If

            Return iIndex
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    'Establece el color del nodo en el treeview.
    Private Function GetColorDeDocumentacionCarpeta(ByVal tNode As WinControls.ListView.TreeListNode, ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Integer, ByRef oColoresUsados As ArrayList) As Color
        ' With a modified title type or a nonzero m_iTipoDocumentoTramite, every folder is teal in
        ' the normal font. Otherwise Archivo_Requerido = 1 gives black bold and any other non-null
        ' value teal normal. Group id 0, no row or a null value keep the initial black with the
        ' node's font unchanged, so such folders fall under the black legend entry.
        Dim oRows As DataRow()
        Dim colorCarpeta As Color = Color.Black

        Try
            'Obtener el archivo requerido campo de la tabla Tipos_Grupos_Documentales_Documentacion
            If m_bTipoDocumentoTituloSeleccionadoEsModificado Or m_iTipoDocumentoTramite Then
                colorCarpeta = COLOR_CARPETA_OBLIGATORIA_ARCHIVO_NO_REQUERIDO
                tNode.Font = m_FontNormal
            Else
                If iIdGrupoDocumental Then
                    oRows = m_dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select("Id_Documentacion=" & iIdDocumentacion.ToString & " And Id_grupo_documental= " & iIdGrupoDocumental)
                    If oRows.GetLength(0) > 0 AndAlso Not oRows(0)("Archivo_Requerido") Is System.DBNull.Value Then
                        If oRows(0)("Archivo_Requerido") = 1 Then
                            colorCarpeta = COLOR_CARPETA_OBLIGATORIA_ARCHIVO_REQUERIDO
                            tNode.Font = m_FontBold
                        Else
                            colorCarpeta = COLOR_CARPETA_OBLIGATORIA_ARCHIVO_NO_REQUERIDO
                            tNode.Font = m_FontNormal
                        End If
                    End If
                End If
            End If

            If Not oColoresUsados.Contains(colorCarpeta) Then
                oColoresUsados.Add(colorCarpeta)
            End If

            Return colorCarpeta
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Reads Id_Tipo_Rama for the thematic group and the selected title type, or -1 when no row
    ''' matches. With several matches the first row returned by Select wins.
    ''' </summary>
    Private Function GetTipoRamaDocumentoSeleccionado() As Integer
        Dim iTipoRama As Integer = -1 ' Vale cero para el trabajo básico y 1 para el resto
        Dim sWhere As String

        Try
            sWhere = "Id_Tipo_Grupo_Tematico = " & m_iIdGrupoTematico & _
                                " AND Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumentoTituloSeleccionado

            If m_dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sWhere).Length > 0 Then
                iTipoRama = CType(m_dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(sWhere)(0)("Id_Tipo_Rama"), Integer)
            End If

            Return iTipoRama

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Unlike the other handlers this one shows errors to the user instead of rethrowing them. The
    ''' URL is the UrlTramitacionTraballos setting followed by the number of IconosAyuda.DocNueva,
    ''' 3.
    ''' </summary>
    Private Sub LinkClaves_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            Dim UrlAyuda As String = System.Configuration.ConfigurationSettings.AppSettings.Get("UrlTramitacionTraballos") & IconosAyuda.DocNueva
            Call Generic.ServiceComponents.IOUtils.StartFile(UrlAyuda)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(Generic.resources.ResourcesPool.DefaultError, exc.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps exactly one of grid columns 15, 16 and 17 set in the current row. Turning one to "1"
    ''' clears the other two, and clearing the only one set puts its "1" back. Example: with 15 set,
    ''' setting 17 clears 15 and 16, and unsetting 17 then restores it because 15 and 16 are both 0.
    ''' </summary>
    Friend Sub Grid_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grid.CurrentCellChanged
        Try

            If Me.grid.CurrentCell.ColIndex = 15 Then

                'Si es verdad que intento meter un uno en la celda.
                If grid.Item(Me.grid.CurrentCell.RowIndex, 15).Text = "1" Then

                    grid.Item(Me.grid.CurrentCell.RowIndex, 17).Text = 0
                    grid.Item(Me.grid.CurrentCell.RowIndex, 16).Text = 0
                Else
                    If grid.Item(Me.grid.CurrentCell.RowIndex, 17).Text = 0 AndAlso grid.Item(Me.grid.CurrentCell.RowIndex, 16).Text = 0 Then
                        grid.Item(Me.grid.CurrentCell.RowIndex, 15).Text = "1"

                    End If
                End If
            End If


            If Me.grid.CurrentCell.ColIndex = 17 Then


                'Si es verdad que intento meter un uno en la celda.
                If grid.Item(Me.grid.CurrentCell.RowIndex, 17).Text = "1" Then

                    grid.Item(Me.grid.CurrentCell.RowIndex, 15).Text = 0
                    grid.Item(Me.grid.CurrentCell.RowIndex, 16).Text = 0


                Else
                    If grid.Item(Me.grid.CurrentCell.RowIndex, 15).Text = 0 AndAlso grid.Item(Me.grid.CurrentCell.RowIndex, 16).Text = 0 Then

                        grid.Item(Me.grid.CurrentCell.RowIndex, 17).Text = "1"

                    End If
                End If
            End If

            If Me.grid.CurrentCell.ColIndex = 16 Then

                'Si es verdad que intento meter un uno en la celda.

                If grid.Item(Me.grid.CurrentCell.RowIndex, 16).Text = "1" Then

                    grid.Item(Me.grid.CurrentCell.RowIndex, 17).Text = 0
                    grid.Item(Me.grid.CurrentCell.RowIndex, 15).Text = 0

                Else
                    If grid.Item(Me.grid.CurrentCell.RowIndex, 15).Text = 0 AndAlso grid.Item(Me.grid.CurrentCell.RowIndex, 17).Text = 0 Then
                        grid.Item(Me.grid.CurrentCell.RowIndex, 16).Text = "1"
                    End If
                End If
            End If

            'Buscar entre los iconos de la columna la opcion que se ha elegido para seguir los cambios
            m_iTipoDocumentoTramite = 0 'Cero es la opcion por defino
            ' Outside column 13 the value stays 0. In column 13 the combo's ControlValue survives
            ' only when it is 2 and grid column 9 of the row is not "1"; anything else becomes 0.
            ' Errors here are swallowed so the tree is still redrawn.
            Try
                If Me.grid.CurrentCell.ColIndex = CARPETA_TORTAFEN Then

                    'columna de tramite.
                    If Me.grid.CurrentCell.ColIndex = CARPETA_TORTAFEN Then

                        m_iTipoDocumentoTramite = Me.grid.CurrentCell.Renderer.ControlValue
                    End If

                    'comprobamos que no seleccion un registro no permitido.

                    If grid.Item(Me.grid.CurrentCell.RowIndex, 9).Text <> "1" And m_iTipoDocumentoTramite = 2 Then


                        m_iTipoDocumentoTramite = 2
                    Else
                        m_iTipoDocumentoTramite = 0



                    End If

                End If


            Catch ex As Exception

            End Try


            ' Every cell change ends here, so the tree follows the current row and the colour rule
            ' that depends on m_iTipoDocumentoTramite.
            DesplegarArbol()
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Private Sub treeCarpetas_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles treeCarpetas.GotFocus
        Try

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Finds the node by passing the CheckBox's Tag to treeCarpetas.GetItemAt. A checked node turns
    ''' teal and its documentation id is listed; an unchecked node turns blue and its id is removed.
    ''' </summary>
    Private Sub treeCarpetas_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim nodoCheked As WinControls.ListView.TreeListNode
        Dim iIdDocumentacion As Integer

        Try
            Dim oCheck As CheckBox

            oCheck = CType(sender, CheckBox)
            nodoCheked = CType(treeCarpetas.GetItemAt(oCheck.Tag), WinControls.ListView.TreeListNode)
            iIdDocumentacion = CType(nodoCheked.Tag, Integer)

            If oCheck.Checked Then
                nodoCheked.ForeColor = Me.COLOR_CARPETA_OBLIGATORIA_ARCHIVO_NO_REQUERIDO
                If Not m_oIdsEstructurasAInsertar.Contains(iIdDocumentacion) Then
                    m_oIdsEstructurasAInsertar.Add(iIdDocumentacion)
                End If
            Else
                nodoCheked.ForeColor = COLOR_CARPETA_OPCIONAL
                If m_oIdsEstructurasAInsertar.Contains(iIdDocumentacion) Then
                    m_oIdsEstructurasAInsertar.Remove(iIdDocumentacion)
                End If
            End If
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Adds three Int16 flag columns to m_dTableDocumentos, so it must run once per table, because
    ''' DataColumnCollection.Add throws on a name that already exists. Rows with solo_modificados =
    ''' 1 start as basic corrections and all others as new documents, and the remaining flag columns
    ''' stay null.
    ''' </summary>
    Private Sub CargarGrid()
        Dim cache As CacheBDCliente

        Try
            cache = New CacheBDCliente

            grid.SetRowHeight(0, 0, 36)
            ' dTableTramite must be set before DiseñoGrid, which binds it as the combo source.
            dTableTramite = CargarComboTramite()

            'Hay que determinar si se trata de un documento o conjunto de documentos nuevos
            'O una modificación de un trabajo existente y el tipo de cambio.

            m_dTableDocumentos.Columns.Add("Nuevo Documento", Type.GetType("System.Int16"))
            m_dTableDocumentos.Columns.Add("Correccion sustancial", Type.GetType("System.Int16"))
            m_dTableDocumentos.Columns.Add("Correccion basica", Type.GetType("System.Int16"))
            Dim i As Integer
            For i = 0 To m_dTableDocumentos.Rows.Count - 1
                'Modificado
                If Not m_dTableDocumentos.Rows(i)("solo_modificados") Is System.DBNull.Value AndAlso m_dTableDocumentos.Rows(i)("solo_modificados") = 1 Then

                    ' DataTable column lookup by name ignores case when no exact match exists, so
                    ' "correccion basica" reaches the "Correccion basica" column added above.
                    m_dTableDocumentos.Rows(i)("correccion basica") = 1
                    'nuevo documento
                Else
                    m_dTableDocumentos.Rows(i)("Nuevo Documento") = 1

                End If

            Next
            DiseñoGrid()

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the grid to m_dTableDocumentos and reapplies every column setting. ComprobarDatos
    ''' calls it again before its dialogs, so the grid reflects columns added there.
    ''' </summary>
    Private Sub DiseñoGrid()
        Try
            Dim iColumn As Byte
            With grid
                .SuspendLayout()

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False
                .Bind(m_dTableDocumentos)
                ' Margen archivos y carpetas

                .SetRowHeight(1, m_dTableDocumentos.Rows.Count, labelGrupoRaiz1.Height)
                .Properties.RowHeaders = False
                .Properties.DisplayHorzLines = True
                .Properties.DisplayVertLines = True
                'Que columnas son mas grandes
                .Binder.InternalColumns(PRESUPUESTO_VERIFICADO_OK_INDEX).StyleInfo.DataSource = dTableTramite
                ' Binder column 12, Tramite in the enum, becomes an exclusive choice list over
                ' dTableTramite that shows nombre and stores id_visado_tramite as Int32, the value
                ' ComprobarDatos compares with tiposTramite.
                .Binder.InternalColumns(PRESUPUESTO_VERIFICADO_OK_INDEX).StyleInfo.DisplayMember = dTableTramite.Columns("nombre").ColumnName
                .Binder.InternalColumns(PRESUPUESTO_VERIFICADO_OK_INDEX).StyleInfo.ValueMember = dTableTramite.Columns("tipos_documentos_visadotramite.id_visado_tramite").ColumnName
                .Binder.InternalColumns(PRESUPUESTO_VERIFICADO_OK_INDEX).StyleInfo.CellValueType = Type.GetType("System.Int32")
                .Binder.InternalColumns(PRESUPUESTO_VERIFICADO_OK_INDEX).StyleInfo.ExclusiveChoiceList = True

                ' Binder columns 0 to 11 hold catalog data and become read-only, unclickable text,
                ' leaving only the processing type and the three flags editable.
                For iColumn = 0 To 11
                    .Binder.InternalColumns(iColumn).StyleInfo.Clickable = False
                    .Binder.InternalColumns(iColumn).StyleInfo.ReadOnly = True
                    .SetColumnCellType(iColumn, WinDataGrid.CellTypes.TextBox)
                Next iColumn

                .SetColumnCellType(PRESUPUESTO_VERIFICADO_OK_INDEX, WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(CARPETA_TORTAFEN, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(CARPETA_TORTAFEN, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(ICONO_VACIO, WinDataGrid.CellTypes.PushButton)
                'NEW COLUMNS
                .SetColumnCellType(15, WinDataGrid.CellTypes.PushButton)
                .SetColumnCellType(16, WinDataGrid.CellTypes.PushButton)

                ' Zero widths and hidden columns keep ids, obligation marks and the URL in the
                ' bound data for the code, while the grouping, the name, the processing type and
                ' the flags stay visible.
                .SetColWidth(1, 1, 0)
                .SetColWidth(2, 2, 0)
                .SetColWidth(3, 3, 118) 'Agrupador
                .SetColWidth(15, 15, 48) 'Nuevo documento
                .SetColWidth(16, 16, 70) 'Correccion sustancial
                .SetColWidth(17, 17, 62) 'Correccion basica

                .SetColHidden(4, 4, True)
                .SetColHidden(3, 3, False)  'Agrupador
                .SetColWidth(5, 5, 336) 'Trabajos / documentos
                .SetColWidth(7, 7, 0) ' 
                .SetColWidth(8, 8, 0) ' 
                .SetColWidth(9, 10, 0) ' 
                .SetColWidth(6, 6, 0) ' 
                .SetColWidth(CARPETA_TORTAFEN, CARPETA_TORTAFEN, 70)
                .SetColHidden(9, PRESUPUESTO_INDEX, True)
                .SetColHidden(PRESUPUESTO_VERIFICADO_KO_INDEX, PRESUPUESTO_VERIFICADO_KO_INDEX, True)
                .SetColHidden(PRESUPUESTO_VERIFICADO_OK_INDEX, PRESUPUESTO_VERIFICADO_OK_INDEX, True)
                .SetColHidden(6, 6, True)
                .SetColHidden(1, 1, True) 'Columna de id_tipo_documento_titulo
                .SetColHidden(2, 2, True) 'Columna de id_fase

                .SetColHidden(ICONO_VACIO, ICONO_VACIO, True)
                .SetColWidth(ICONO_VACIO, ICONO_VACIO, 0)
                .SetColHidden(18, 18, True)

                .BorderStyle = BorderStyle.FixedSingle

                'Margen de filas
                .Properties.DisplayHorzLines = True
                .Properties.DisplayVertLines = True

                ' Hace visible el control
                grid.Visible = True
                grid.BringToFront()

                grid.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

                .Refresh()
            End With
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the catalog table from m_dSetTipos itself, not a copy, so the combo and the catalog
    ''' share the same rows.
    ''' </summary>
    Private Function CargarComboTramite() As DataTable
        Dim dTableEstados As DataTable = New DataTable()

        Try
            Return m_dSetTipos.Tables("TIPOS_Documentos_VisadoTramite")
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' A click on column 5, the document name, opens that row's tree. A click on column 3, the
    ''' grouping column, moves the current cell to column 0, so that column never keeps the focus.
    ''' </summary>
    Private Sub grid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid.Click
        Try
            'Si estamos pulsando sobre la celda que toca el árbol hay que cargarlo y analizar las carpetas
            If Me.grid.CurrentCell.ColIndex = 5 Then
                DesplegarArbol()
            End If

            If Me.grid.CurrentCell.ColIndex = 3 Then
                grid.CurrentCell.MoveTo(grid.CurrentCell.RowIndex, 0)
                grid.Refresh()
            End If
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Responde al click del mouse en la columna con el documento y pinta el correspondiente árbol.
    ''' </summary>
    Private Sub DesplegarArbol()
        ' Does nothing on an empty grid. Reads the title id from hidden grid column 1 and the
        ' modified state from columns 16 and 17 of the current row. Each row's icon is then set by
        ' comparing its column 1 with that id.
        Try
            If grid.Binder.RecordCount > 0 Then

                m_iIdTipoDocumentoTituloSeleccionado = grid.Item(Me.grid.CurrentCell.RowIndex, 1).Text
                If grid.Item(Me.grid.CurrentCell.RowIndex, 17).Text = "1" Or grid.Item(Me.grid.CurrentCell.RowIndex, 16).Text = "1" Then
                    m_bTipoDocumentoTituloSeleccionadoEsModificado = True
                Else
                    m_bTipoDocumentoTituloSeleccionadoEsModificado = False
                End If

                'En cuanto hacemos click ponemos la celda a cero en el virtual grid
                'para que no se vuelva a meter en este procedimiento
                grid.CurrentCell.MoveTo(grid.CurrentCell.RowIndex, 0)
                Dim iLoop As Integer
                ' Rows run from 1 to RecordCount because grid row 0 is the header.
                For iLoop = 1 To grid.Binder.RecordCount
                    If grid.Item(iLoop, 1).Text = m_iIdTipoDocumentoTituloSeleccionado Then
                        grid.Item(iLoop, 1).BackgroundImage = ResourcesPool.GetBitmap("imgIconoDesplegado")
                    Else
                        grid.Item(iLoop, 1).BackgroundImage = ResourcesPool.GetBitmap("imgIconoDesplegar")
                    End If
                Next iLoop
                GenerarArbol()
            End If


        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub chkClonarColegiados_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkClonarColegiados.CheckedChanged
        Try
            ' OJO, si la casilla no está visible y, por lo tanto, no interviene en el proceso
            ' se establece el estado de los botones de acceder a wizard finalizar y siguiente, teniendo
            ' en cuenta que estamos en el asistente de Firma por encomienda.
            If m_bModoTrabajosConComunicacionEncomendaInexistente Then
                ' Gives the same Next and Finish pairing that SetUserChoice sets on entry, so
                ' toggling the box on the panel matches re-entering it.
                If chkClonarColegiados.Checked Then
                    RaiseEvent EnableNext()
                    RaiseEvent DisableFinish()
                Else
                    RaiseEvent DisableNext()
                    RaiseEvent EnableFinish()
                End If
            Else
                ' no es necesario establecer los valores para la activación de buttons
                ' porque no interviene en el proceso
            End If
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds m_dTableModalidadGuia and the label beside the modality radio buttons. A document
    ''' type offers both modalities when exactly two of its groups have no fecha_final. Nothing is
    ''' added when Tipos_Documentos_Grupos_Documentales lacks the Modalidad_presentacion column.
    ''' </summary>
    Private Sub ConstruirLabelYDatatableTrabajosquePermitenVariasModalidadesPresentacion()
        Dim sLabel As String = ""
        Dim oTipoDocAComprobar As DataRow
        Try

            m_dTableModalidadGuia = New DataTable("Modalidad_Presentacion")
            m_dTableModalidadGuia.Columns.Add("Id_Tipo_Documento_Titulo", Type.GetType("System.Int16"))
            m_dTableModalidadGuia.Columns.Add("Estructura_Documental_No_Guiada", Type.GetType("System.Byte"))

            If m_dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Columns.Contains("Modalidad_presentacion") Then
                ' Incluiremos los campos que tengan más de una modalidad de presentación
                ' Esto es los que tengan el campo modalidad_presentacion a null
                For Each oTipoDocAComprobar In m_dTableDocumentos.Rows
                    ' Each such type gets a row: False, stored in the Byte column as 0, when
                    ' TipoEstructura is 0 or 2, and True, stored as 1, when it is 1. Only
                    ' TipoEstructura 2 also names the type in the label.
                    If m_dSetTipos.Tables("Tipos_Documentos_Grupos_Documentales").Select("fecha_final is null and id_tipo_documento=" & oTipoDocAComprobar("id_tipo_documento_titulo")).Length = 2 Then
                        ' El documento es susceptible de tener varias modalidades de presentación
                        If m_iTipoEstructura = 2 Then
                            ' provoca el label informativo de los trabajos que permiten ambas modalidades de presentación
                            sLabel &= "[" & oTipoDocAComprobar(ColumnasTiposDocumentos.Documento).trim & "]" & ", "
                        End If
                        If m_iTipoEstructura = 2 Or m_iTipoEstructura = 0 Then
                            ' tanto la estructura simplificada como la completa pueden ir con
                            ' estructura guiada o no guiada, siempre a elección del usuario último
                            m_dTableModalidadGuia.Rows.Add(New Object() {oTipoDocAComprobar("id_tipo_documento_titulo"), False})
                        Else
                            m_dTableModalidadGuia.Rows.Add(New Object() {oTipoDocAComprobar("id_tipo_documento_titulo"), True})
                        End If

                    End If
                Next oTipoDocAComprobar

                If sLabel <> "" Then
                    ' Drops the trailing ", " and adds the resource prefix. Example: a
                    ' 200-character result is cut to its first 148 characters plus ":", 149 in
                    ' all, while shorter ones keep their own closing colon.
                    sLabel = sLabel.Substring(0, sLabel.Length - 2)
                    sLabel = ResourcesPool.GetString("TextEstructuraDocumentalModalidadPresentacion") & " seleccionada para " & sLabel & ":"
                    If sLabel.Length > 150 Then
                        sLabel = sLabel.Substring(0, 148) & ":" ' la suma 150 porque concateno con dos puntos, así que hay que cortar la cadena en el caracter 148
                    End If
                End If
            End If

            ' provoca que la label informativa sobre el tipo de estructura sólo se vea en los casos
            ' en que algún trabajo permite cualquiera de las dos modalidades de presentación
            If sLabel <> "" Then
                ' The label and the radio group appear only when at least one type was named,
                ' which needs TipoEstructura 2.
                WinLabeltipoestructura.Visible = True
                GroupBoxTipoEstructura.Visible = True
                WinLabeltipoestructura.Text = sLabel
            Else
                WinLabeltipoestructura.Visible = False
                GroupBoxTipoEstructura.Visible = False
            End If

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the tree on every change; SetUserChoice detaches this handler while it sets Guiada
    ''' during a load.
    ''' </summary>
    Private Sub rbtTipoEstructuraGuiada_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtTipoEstructuraGuiada.CheckedChanged
        Try
            GenerarArbol()

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Private Sub rbtTipoEstructuraNoGuiada_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtTipoEstructuraNoGuiada.CheckedChanged
        Try
            ' Under the administration agreement, choosing No guiada only warns here;
            ' ComprobarDatos asks again and can stop the step.
            If m_bConvenioAdministracion Then
                If rbtTipoEstructuraNoGuiada.Checked Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageEstructuraNoGuiadaNoPermitidadAdministracion"))
                End If
            End If
            GenerarArbol()

        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub WinLabelTramite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLabelTramite.LinkClicked
        Dim cache As CacheBDCliente = New CacheBDCliente()
        Dim DatasetGT As DataSet = New DataSet()
        Dim tablaGT As DataTable
        Dim sTexto As String
        Try

            ' Shows the observaciones of the current thematic group, with that group's image key,
            ' only when the text is not empty. A group with no row makes the (0) index throw,
            ' which is logged and rethrown.
            tablaGT = cache.DameTabla(DatasetGT, "Tipos_Wizard_Grupos_Tematicos")
            sTexto = tablaGT.Select("Tipos_Wizard_Grupos_Tematicos.id_tipo_grupo_tematico=" & m_iIdGrupoTematico)(0)("observaciones")
            Dim Ayuda As FormInformacion = New FormInformacion(WinLabelTramite.Text, sTexto)
            If sTexto <> "" Then
                Ayuda.ShowCancel = False
                Ayuda.ShowCheck = False
                Ayuda.Height = 500
                Ayuda.IconImage = CargarImagenSegunGrupoTematico(CType(m_iIdGrupoTematico, tiposGrupostematicos))
                Ayuda.ColorLabel = Color.Black
                Ayuda.ShowDialog()
            End If
            ' Disposed on both paths, since the form is created before the empty-text test.
            Ayuda.Dispose()
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub
    ''' <summary>
    ''' Maps a thematic group to an image resource key without touching any control; unlisted groups
    ''' get imgasistenteconstruccion. The parameterless overload further down also sets
    ''' WinPictureFase.Image.
    ''' </summary>
    Private Function CargarImagenSegunGrupoTematico(ByVal iIdGrupoTematico As SolteVan.ComponentesDeServidor.Constantes.tiposGrupostematicos) As String

        Try
            Dim turi As String
            Select Case iIdGrupoTematico

                Case tiposGrupostematicos.Construccion
                    turi = "imgasistenteconstruccion"
                Case tiposGrupostematicos.Demoliciones
                    turi = "imgAsistenteDemolicion"
                Case tiposGrupostematicos.Urbanizacion
                    turi = "imgasistenteconstruccion"
                Case tiposGrupostematicos.OtrosTrabajos
                    turi = "imgAsistenteotrostrabajos"
                Case tiposGrupostematicos.Planeamiento
                    turi = "imgAsistenteurbanismo"
                Case tiposGrupostematicos.Construccion
                    turi = "imgAsistenteurbanismo"
                Case Else
                    turi = "imgasistenteconstruccion"

            End Select

            Return turi
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Function
    Private Sub picHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHelp.Click
        Try
            ' General help: the UrlTramitacionTraballos setting followed by 0.
            Dim UrlAyuda As String = System.Configuration.ConfigurationSettings.AppSettings.Get("UrlTramitacionTraballos") & 0
            Call Generic.ServiceComponents.IOUtils.StartFile(UrlAyuda)
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Private Sub picHelpclaves_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHelpClaves.Click
        Try
            ' Same URL as LinkClaves_LinkClicked, but errors are rethrown here instead of being
            ' shown.
            Dim UrlAyuda As String = System.Configuration.ConfigurationSettings.AppSettings.Get("UrlTramitacionTraballos") & IconosAyuda.DocNueva
            Call Generic.ServiceComponents.IOUtils.StartFile(UrlAyuda)
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Reads m_iIdGrupoTematico, so it must run after SetUserChoice has read the group.
    ''' EstablecerPropiedadesIniciales calls it for the header image and ignores the returned key.
    ''' </summary>
    Private Function CargarImagenSegunGrupoTematico() As String

        Try
            Dim turi As String

            Select Case m_iIdGrupoTematico
                Case tiposGrupostematicos.Construccion
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgasistenteconstruccion")
                    turi = "imgasistenteconstruccion"
                Case tiposGrupostematicos.Demoliciones
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgAsistenteDemolicion")
                    turi = "imgAsistenteDemolicion"
                Case tiposGrupostematicos.Urbanizacion
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgasistenteconstruccion")
                    turi = "imgasistenteconstruccion"
                Case tiposGrupostematicos.OtrosTrabajos
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgAsistenteotrostrabajos")
                    turi = "imgAsistenteotrostrabajos"
                Case tiposGrupostematicos.Planeamiento
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgAsistenteurbanismo")
                    turi = "imgAsistenteurbanismo"
                Case tiposGrupostematicos.Construccion
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgAsistenteurbanismo")
                    turi = "imgAsistenteurbanismo"
                Case Else
                    WinPictureFase.Image = ResourcesPool.GetBitmap("imgasistenteconstruccion")
                    turi = "imgasistenteconstruccion"
            End Select
            Return turi
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    Private Sub WinPictureFase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinPictureFase.Click
        Try
            ' Clicking the header image shows the same help as the procedure link. That handler
            ' reads neither sender nor e, so Nothing is passed for both.
            WinLabelTramite_LinkClicked(Nothing, Nothing)
        Catch exc As LogSavedException
            Throw exc
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region
#End Region

End Class
