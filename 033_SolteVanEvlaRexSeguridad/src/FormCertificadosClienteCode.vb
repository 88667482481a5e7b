' Drives a certificate selection dialog. It fills the dialog's list view with the valid
' certificates returned by CertificadoTORTAFEN, optionally narrowed to the NIFs of the document's
' agents or of a function picked with generated radio buttons, and it records the chosen
' certificate on the form when the user accepts. Each constructor fixes a mode that
' RefrescarCertificados later branches on: plain, filtered by serial number and DNI, or colegiados
' with a functions table or an agents data set. FormCertificadosClienteCode_Load must run first:
' it builds the image list and function controls, does the first fill and starts a background
' thread. That thread re-runs the refresh on the form's thread every few seconds until PararHilo
' clears its flag. Nearly every method logs unexpected errors remotely and rethrows them as
' LogSavedException, passing an existing LogSavedException through unchanged.
Option Explicit On 

Imports System.Collections.Generic
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms
Imports System.Threading
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex
Imports System.Diagnostics

Public Class FormCertificadosClienteCode
#Region " Enumeraciones "

    ''' <summary>
    ''' Image indices into the form's ImageList. The values must match the positions in
    ''' oArrayRecursosImagenes, because InicializarImageList adds the bitmaps in array order.
    ''' ConfiguraImagen maps each certifying entity onto one of these.
    ''' </summary>
    Enum Imagenes
        Colegiado = 0
        Certificado = 1
        TORTAFEN = 2
        DNIe = 3
        FNMT = 4
        FirmaProfesional = 5
        Camerfirma = 6
    End Enum

    ''' <summary>
    ''' Column positions of the certificate list view. RellenarListViewCertificados adds subitems in
    ''' exactly this order: name as the item text, then CA, DNI, serial, end date, store index and
    ''' entity id. WinButtonAceptar_Click reads columns by these values, so reordering either side
    ''' breaks those reads.
    ''' </summary>
    Enum Columnas
        Nombre = 0
        CA = 1
        DNI = 2
        NumeroSerie = 3
        FechaFin = 4
        Indice = 5
        IdEntidadCertificadora = 6
    End Enum

    Enum ColumnasColegiados
        NumCol = 0
        Nombre = 1
        IdEntidad = 2
    End Enum
#End Region

#Region "Variables Miembro"
    'Constante con el Id_Funcion del técnico
    Const ID_FUNCION_OTROS_TECNICOS As Integer = 36
    ''' <summary>
    ''' These two function ids never get a radio button or label of their own. RefrescarCertificados
    ''' treats them, like -1, as a request for the unfiltered certificate list.
    ''' </summary>
    Const ID_FUNCION_OTROS_AGENTES As Integer = 37
    ''' <summary>
    ''' Generated controls are named prefix plus Id_Funcion, and GetFuncionSeleccionada recovers the
    ''' id by stripping the prefix. For example, rbt_12 gives 12, so the control name is the only
    ''' link between a control and its function row.
    ''' </summary>
    Const PREFIJO_NOMBRE_RADIOBUTTONS As String = "rbt_"
    Const PREFIJO_NOMBRE_LABEL As String = "lblFuncion_"

    ''' <summary>
    ''' The dialog this class drives. All UI work goes through this reference, and the refresh
    ''' thread marshals its calls onto it with Invoke.
    ''' </summary>
    Private m_MefrmFormCertificadosCliente As FormCertificadosCliente

    ''' <summary>
    ''' Resource keys of the list icons, in Imagenes order.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = {"imgPequeArquitecto", "imgIconoCertificado", "imgIconoCertificadoTORTAFEN", "imgIconoCertificadoDNIe", "imgIconoCertificadoFNMTM", "imgIconoCertificadoFirmaProfesional", "imgIconoCertificadoCamerfirma"}
    Private oImageList As ImageList
    Private m_iCurrentLanguage As Integer
    Private m_bLenguajeCargado As Boolean

    ''' <summary>
    ''' Optional filters passed to GetCertificadosValidos in the non-colegiados mode. They stay
    ''' empty unless the serial/DNI constructor sets them.
    ''' </summary>
    Private m_sNumeroSerie As String = ""
    Private m_sDNI As String = ""
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' True for the three constructors that take an expediente and a document. It switches
    ''' RefrescarCertificados to NIF-based filtering and lets Load create the function controls when
    ''' tracing is on.
    ''' </summary>
    Private m_bColegiados As Boolean = False
    Private m_iIdEntidad As Integer

    'Thread para refrescar la lista de certificados automáticamente cada X segundos
    Dim m_bRunRefreshThread As Boolean
    ''' <summary>
    ''' Refresh interval in seconds, read from IntervaloRefrescoSeleccionCertificados. A value that
    ''' cannot convert to Integer falls back to 2.
    ''' </summary>
    Dim sleep_time_thread As Integer
    Dim m_oThreadRefresh As Thread
    ''' <summary>
    ''' Height the dialog is shrunk to in the layouts that hide the function group box.
    ''' </summary>
    Dim FORM_HEIGHT_CONTRAIDO As Integer = 283

    ''' <summary>
    ''' Last row the user selected. It is kept across refreshes so RellenarListViewCertificados can
    ''' reselect the same certificate by its Name after the list is rebuilt.
    ''' </summary>
    Private m_itemCertificadoSeleccionado As ListViewItem

    ''' <summary>
    ''' Functions table; the columns read here are Id_Funcion, Nombre, Nifs and Agentes. It feeds
    ''' both the function selectors and the NIFs of the chosen function.
    ''' </summary>
    Private m_dtFunciones As DataTable

    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Agents of the document. In non-trace colegiados mode, every "nif" value of every table
    ''' becomes a filter.
    ''' </summary>
    Private m_dSetAgentes As DataSet

    Private m_dSetTipos As DataSet

    ''' <summary>
    ''' When true, certificates whose IdEntidadCertificadora is TORTAFEN are left out of the
    ''' filtered list, and the policy label gets its message.
    ''' </summary>
    Private m_bNecesitaCumplirPoliticaFirma As Boolean
    Private m_bExistePuedeFirmar As Boolean

#End Region

#Region "Constructores"
    ''' <summary>
    ''' Plain mode: collapses the dialog and hides the function group and help icon. It moves the
    ''' certificate group into the function group's place so the collapsed layout has no gap.
    ''' </summary>
    Public Sub New(ByRef frmFormCertificadosCliente As FormCertificadosCliente)
        MyBase.New()

        Try
            m_MefrmFormCertificadosCliente = CType(frmFormCertificadosCliente, FormCertificadosCliente)

            m_MefrmFormCertificadosCliente.Height = FORM_HEIGHT_CONTRAIDO
            m_MefrmFormCertificadosCliente.grpSelFuncion.Visible = False
            m_MefrmFormCertificadosCliente.grpSelCertificados.Location = m_MefrmFormCertificadosCliente.grpSelFuncion.Location
            m_MefrmFormCertificadosCliente.picHelp.Visible = False
            Try
                ' The implicit string-to-Integer conversion throws on a non-numeric value, and the
                ' inner catch turns that into the default interval.
                sleep_time_thread = ConfigurationSettings.AppSettings("IntervaloRefrescoSeleccionCertificados")
            Catch ex As Exception
                sleep_time_thread = 2 'Si no esta definido coge 2 segundos
            End Try

        Catch ex As LogSavedException
            ' An already logged exception is passed on without logging it again. Any other
            ' exception is logged remotely and replaced by a new LogSavedException, so callers
            ' only ever see that one type.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same collapsed layout as the plain constructor, plus the serial number and DNI filters that
    ''' ObteneryMostrarCertificadosValidos passes to GetCertificadosValidos.
    ''' </summary>
    Public Sub New(ByRef frmFormCertificadosCliente As FormCertificadosCliente, ByVal sNumeroSerie As String, ByVal sDNI As String)
        MyBase.New()

        Try
            m_MefrmFormCertificadosCliente = CType(frmFormCertificadosCliente, FormCertificadosCliente)
            m_sNumeroSerie = sNumeroSerie
            m_sDNI = sDNI

            m_MefrmFormCertificadosCliente.Height = FORM_HEIGHT_CONTRAIDO
            m_MefrmFormCertificadosCliente.grpSelFuncion.Visible = False
            m_MefrmFormCertificadosCliente.grpSelCertificados.Location = m_MefrmFormCertificadosCliente.grpSelFuncion.Location
            m_MefrmFormCertificadosCliente.picHelp.Visible = False
            Try
                sleep_time_thread = ConfigurationSettings.AppSettings("IntervaloRefrescoSeleccionCertificados")
            Catch ex As Exception
                sleep_time_thread = 2
            End Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Colegiados mode without a functions table or agents. Unlike the other constructors, it
    ''' leaves the dialog's height and group boxes as designed.
    ''' </summary>
    Public Sub New(ByRef frmFormCertificadosCliente As FormCertificadosCliente, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        MyBase.New()
        Try
            m_MefrmFormCertificadosCliente = CType(frmFormCertificadosCliente, FormCertificadosCliente)
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento

            m_bColegiados = True
            Try
                sleep_time_thread = ConfigurationSettings.AppSettings("IntervaloRefrescoSeleccionCertificados")
            Catch ex As Exception
                sleep_time_thread = 2
            End Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Colegiados mode with a functions table, from which Load builds the function selectors when
    ''' tracing is on. The policy flag also decides up front whether the help icon about
    ''' non-TORTAFEN certificates is visible.
    ''' </summary>
    Public Sub New(ByRef frmFormCertificadosCliente As FormCertificadosCliente, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dtFunciones As DataTable, ByVal bNecesitaCumplirPoliticaFirma As Boolean, ByRef bExistePuedefirmar As Boolean)
        MyBase.New()
        Try
            m_MefrmFormCertificadosCliente = CType(frmFormCertificadosCliente, FormCertificadosCliente)
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento

            m_dtFunciones = dtFunciones
            m_bColegiados = True
            m_bNecesitaCumplirPoliticaFirma = bNecesitaCumplirPoliticaFirma
            If bNecesitaCumplirPoliticaFirma Then
                m_MefrmFormCertificadosCliente.picIconoAyudaCertNoTORTAFEN.Visible = True
            Else
                m_MefrmFormCertificadosCliente.picIconoAyudaCertNoTORTAFEN.Visible = False
            End If
            m_bExistePuedeFirmar = bExistePuedefirmar
            Try
                sleep_time_thread = ConfigurationSettings.AppSettings("IntervaloRefrescoSeleccionCertificados")
            Catch ex As Exception
                sleep_time_thread = 2
            End Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Colegiados mode filtered by the document's agents. The signing policy is switched off here,
    ''' so no certificate is hidden by its entity, and the layout is collapsed as in plain mode.
    ''' </summary>
    Public Sub New(ByRef frmFormCertificadosCliente As FormCertificadosCliente, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetAgentes As DataSet)
        MyBase.New()

        Try
            m_MefrmFormCertificadosCliente = CType(frmFormCertificadosCliente, FormCertificadosCliente)
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_dSetAgentes = dSetAgentes
            m_bColegiados = True
            m_bNecesitaCumplirPoliticaFirma = False
            m_bExistePuedeFirmar = True

            m_MefrmFormCertificadosCliente.Height = FORM_HEIGHT_CONTRAIDO
            m_MefrmFormCertificadosCliente.grpSelFuncion.Visible = False
            m_MefrmFormCertificadosCliente.grpSelCertificados.Location = m_MefrmFormCertificadosCliente.grpSelFuncion.Location
            Try
                sleep_time_thread = ConfigurationSettings.AppSettings("IntervaloRefrescoSeleccionCertificados")
            Catch ex As Exception
                sleep_time_thread = 2
            End Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Rebuilds the form's ImageList from the resource pool at 16x16. It clears the list first so a
    ''' repeated load does not append duplicates and shift the Imagenes indices.
    ''' </summary>
    Private Sub InicializarImageList()
        Dim iContador As Integer
        Dim oImg As Image

        Try
            oImageList = m_MefrmFormCertificadosCliente.ImageList
            oImageList.Images.Clear()
            oImageList.ImageSize = New Size(16, 16)
            For iContador = 0 To oArrayRecursosImagenes.Length - 1
                oImg = ResourcesPool.GetBitmap(oArrayRecursosImagenes(iContador))
                oImageList.Images.Add(oImg)
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region " Code Created "

    ''' <summary>
    ''' Order matters here. The radio buttons must exist before the first refresh, because
    ''' GetFuncionSeleccionada reads them. The image list must also be attached before rows carrying
    ''' image indices are added.
    ''' </summary>
    Friend Sub FormCertificadosClienteCode_Load()

        Try
            CargarDsetTipos()
            InicializarImageList()
            ' A missing key converts to False. A value that is not a Boolean string makes CType
            ' throw, which ends Load with a LogSavedException.
            m_bActivarTraza = CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Boolean)

            If m_bActivarTraza AndAlso m_bColegiados Then
                Me.CrearRadioButtons()
            End If
            'Establecer la imagen a mostrar
            m_MefrmFormCertificadosCliente.listViewCertificados.SmallImageList = m_MefrmFormCertificadosCliente.ImageList
            ' First fill, without the wait cursor. m_bFormLoad is still False here, so this call
            ' sets the initial column widths.
            Me.RefrescarCertificados(False)

            ' Started after the first fill, which is why the thread skips its own first pass.
            ArrancarHiloRefresco()
            m_MefrmFormCertificadosCliente.WinButtonAceptar.Focus()
            ' The caption is the plural prompt when there is more than one function row, otherwise
            ' the singular header. The count includes the two "otros" rows.
            If m_dtFunciones IsNot Nothing Then
                If m_dtFunciones.Rows.Count > 1 Then
                    m_MefrmFormCertificadosCliente.grpSelFuncion.Text = ResourcesPool.GetString("TextSeleccionfuncion")
                Else
                    m_MefrmFormCertificadosCliente.grpSelFuncion.Text = ResourcesPool.GetString("TextColumnid_funcion")
                End If
            End If
            ' From here on, refreshes keep whatever column widths the user has set.
            m_bFormLoad = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_MefrmFormCertificadosCliente.Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Reports whether any process with the name configured under
    ''' ProcesoRegistraCertificadosAlmacenWindows is running. GetProcessesByName returns an empty
    ''' array when none matches, which gives False.
    ''' </summary>
    Private Function bProcesoRegistroCertsRunning() As Boolean
        Try
            Dim alProcesos As Process()
            alProcesos = Process.GetProcessesByName(ConfigurationSettings.AppSettings.Get("ProcesoRegistraCertificadosAlmacenWindows"))
            If alProcesos.Length > 0 Then
                Return True
            End If
            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Kills every process with the configured name. Errors while enumerating or killing, for
    ''' example a process that has already exited, are swallowed by the inner catch, so the method
    ''' never reports them.
    ''' </summary>
    Friend Sub EliminaProcesoRegistroCertsRunning()
        Try
            Dim alProcesos As Process()
            Dim p As Process
            Try
                alProcesos = Process.GetProcessesByName(ConfigurationSettings.AppSettings.Get("ProcesoRegistraCertificadosAlmacenWindows"))
                For Each p In alProcesos
                    p.Kill()
                Next
            Catch ex As Exception

            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless overload, the one the function radio buttons' CheckedChanged handlers bind to.
    ''' It refreshes with the wait cursor shown.
    ''' </summary>
    Friend Sub RefrescarCertificados()
        Try
            RefrescarCertificados(True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Outside colegiados mode, it lists every valid certificate. In colegiados mode, it collects
    ''' NIFs from the selected function (trace on) or from the agents data set (trace off). A
    ''' function id of -1 or of an "otros" function shows the unfiltered list; a non-empty NIF list
    ''' filters by those NIFs; an empty list clears the view and shows red messages.
    ''' </summary>
    Friend Sub RefrescarCertificados(ByVal bMostrarWaitCursor As Boolean)
        Try
            Dim sNifs As New ArrayList

            'Cargar los certificados
            Dim oAuth As Authentication

            ' The token check and the registration launch are best effort. Any error here is
            ' swallowed so the list is still refreshed.
            Try
                If bMostrarWaitCursor Then
                    m_MefrmFormCertificadosCliente.Cursor = Cursors.WaitCursor
                End If
                oAuth = New Authentication
                If oAuth.IsTokenInserted Then
                    CompruebaCertUtil()
                End If
            Catch ex As Exception
            End Try


            'Limpiar las labels
            m_MefrmFormCertificadosCliente.LabelCertificados.text = ResourcesPool.GetString("TextSeleccionCertificadosDisponibles")
            ' Label texts and colours are reset on every pass, because an earlier pass may have
            ' turned them red.
            m_MefrmFormCertificadosCliente.LabelCertificados.ForeColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorLabel)

            m_MefrmFormCertificadosCliente.labelAgentes.ForeColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorLabel)
            m_MefrmFormCertificadosCliente.labelAgentes.text = ""
            m_MefrmFormCertificadosCliente.LabelCertificados.Visible = False
            'Poner el mensaje del Pániel de política de firma
            If m_bNecesitaCumplirPoliticaFirma Then
                m_MefrmFormCertificadosCliente.labelPoliticaFirma.Text = ResourcesPool.GetString("TextNoMostrarCertificadosTORTAFEN")
                oAuth = New Authentication
                If oAuth.IsTokenInserted Then
                    m_MefrmFormCertificadosCliente.labelPoliticaFirma.ForeColor = Color.Black
                    m_MefrmFormCertificadosCliente.labelPoliticaFirma.Font = New Font("Tahoma", 8.25, FontStyle.Bold)
                Else
                    m_MefrmFormCertificadosCliente.labelPoliticaFirma.Font = New Font("Tahoma", 8.25, FontStyle.Regular)
                    m_MefrmFormCertificadosCliente.labelPoliticaFirma.ChangeColor()
                End If
            Else
                m_MefrmFormCertificadosCliente.labelPoliticaFirma.Text = ""
                m_MefrmFormCertificadosCliente.labelPoliticaFirma.Font = New Font("Tahoma", 8.25, FontStyle.Regular)
                m_MefrmFormCertificadosCliente.labelPoliticaFirma.ChangeColor()
            End If


            If m_bColegiados Then
                Dim iIdFuncionCarpeta As Integer
                ' With tracing off, iIdFuncionCarpeta keeps its default 0. The unfiltered branch
                ' below is therefore never taken, and the agents' NIFs decide what is shown.
                If m_bActivarTraza Then
                    iIdFuncionCarpeta = GetFuncionSeleccionada()
                    sNifs = GetNifsFuncion(iIdFuncionCarpeta)
                Else
                    ' Example: two tables whose rows hold nifs X1, X2 and X1 give sNifs = {X1,
                    ' X2}, because Contains keeps repeats out.
                    For Each dTable As DataTable In m_dSetAgentes.Tables
                        For Each dRow As DataRow In dTable.Rows
                            If Not sNifs.Contains(dRow("nif")) Then
                                sNifs.Add(dRow("nif"))
                            End If
                        Next
                    Next
                End If
                ' -1 means no function could be read from the controls. In that case the
                ' unfiltered list is shown, with m_bMostrarSinFiltrar set on the form.
                If iIdFuncionCarpeta = ID_FUNCION_OTROS_AGENTES OrElse iIdFuncionCarpeta = ID_FUNCION_OTROS_TECNICOS OrElse iIdFuncionCarpeta = -1 Then
                    m_MefrmFormCertificadosCliente.m_bMostrarSinFiltrar = True
                    If iIdFuncionCarpeta <> -1 Then
                        ' The id must have a row in m_dtFunciones. Otherwise Select(...)(0) throws
                        ' and the refresh ends with a LogSavedException.
                        m_MefrmFormCertificadosCliente.labelAgentes.text = ResourcesPool.GetString("TextAgentes") & m_dtFunciones.Select("Id_Funcion = " & iIdFuncionCarpeta)(0).Item("Agentes")
                        m_MefrmFormCertificadosCliente.labelAgentes.Refresh()
                        m_MefrmFormCertificadosCliente.grpSelCertificados.text = ResourcesPool.GetString("TextSeleccionDeCertificados") & " para " & m_dtFunciones.Select("Id_Funcion = " & iIdFuncionCarpeta)(0).Item("nombre")
                        m_MefrmFormCertificadosCliente.grpSelCertificados.Refresh()
                    End If
                    Me.ObteneryMostrarCertificadosValidos()
                ElseIf sNifs IsNot Nothing AndAlso sNifs.Count > 0 Then
                    ' The caption names the selected function only when tracing is on. With agents
                    ' from the data set, there is no function row to name.
                    If m_bActivarTraza Then
                        m_MefrmFormCertificadosCliente.labelAgentes.text = ResourcesPool.GetString("TextAgentes") & m_dtFunciones.Select("Id_Funcion = " & iIdFuncionCarpeta)(0).Item("Agentes")
                        m_MefrmFormCertificadosCliente.labelAgentes.Refresh()
                        m_MefrmFormCertificadosCliente.grpSelCertificados.text = ResourcesPool.GetString("TextSeleccionDeCertificados") & " para " & m_dtFunciones.Select("Id_Funcion = " & iIdFuncionCarpeta)(0).Item("nombre")
                        m_MefrmFormCertificadosCliente.grpSelCertificados.Refresh()
                    Else
                        m_MefrmFormCertificadosCliente.labelAgentes.text = ResourcesPool.GetString("TextAgentes")
                        m_MefrmFormCertificadosCliente.labelAgentes.Refresh()
                    End If
                    Me.ObteneryMostrarCertificadosValidos(sNifs)
                Else
                    ' No NIFs at all: the list is emptied and both labels turn red. The message
                    ' depends on whether NIFs came from a function or from the document's agents.
                    m_MefrmFormCertificadosCliente.labelAgentes.text = ResourcesPool.GetString("TextNoExisteAgenteFuncion")
                    m_MefrmFormCertificadosCliente.labelAgentes.ForeColor = Color.Red
                    m_MefrmFormCertificadosCliente.grpSelCertificados.Text = ResourcesPool.GetString("TextSeleccionDeCertificados")
                    m_MefrmFormCertificadosCliente.grpSelCertificados.Refresh()
                    m_MefrmFormCertificadosCliente.listViewCertificados.Items.Clear()
                    If m_bActivarTraza Then
                        m_MefrmFormCertificadosCliente.LabelCertificados.Text = ResourcesPool.GetString("TextNoExisteCertificadoFuncion")
                    Else
                        m_MefrmFormCertificadosCliente.LabelCertificados.Text = ResourcesPool.GetString("TextNoExisteCertificadoAgentesDocumento")
                    End If
                    m_MefrmFormCertificadosCliente.LabelCertificados.ForeColor = Color.Red
                    m_MefrmFormCertificadosCliente.LabelCertificados.Visible = True
                End If
            Else
                Me.ObteneryMostrarCertificadosValidos()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_MefrmFormCertificadosCliente.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Launches the registering executable at most once per session. The token state flag is set to
    ''' 1 right after the launch, so the periodic refresh does not start it again. This only happens
    ''' when the MapeoCertTokenTortafenToStoreWindows attribute is "1".
    ''' </summary>
    Private Sub CompruebaCertUtil()
        Dim sEjecutableCert As String
        Dim sPaso As String
        Try
            Try
                sPaso = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MapeoCertTokenTortafenToStoreWindows")
                If Not sPaso Is Nothing AndAlso sPaso = "1" Then
                    sEjecutableCert = ConfigurationSettings.AppSettings.Get("EjecutableRegistraCertificadosAlmacenWindows")
                    If EstadoDeToken.CertificadoRegistradoEnWindows = 0 Then
                        IOUtils.StartFile(sEjecutableCert)
                        EstadoDeToken.CertificadoRegistradoEnWindows = 1
                    End If
                End If

            Catch ex As Exception
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Fills the function group from m_dtFunciones, always ignoring the two "otros" ids. A single
    ''' remaining function becomes a read-only label; several become one radio button each.
    ''' </summary>
    Private Sub CrearRadioButtons()
        Try
            Dim iX As Integer = 6
            Dim iY As Integer = 0
            Dim bChecked As Boolean = True

            ' Exactly one function row outside the "otros" ids gives a fixed label instead of a
            ' lone radio button. GetFuncionSeleccionada repeats this same count, so it looks for
            ' the same kind of control.
            If m_dtFunciones.Select("Id_Funcion <> " & ID_FUNCION_OTROS_TECNICOS & " AND Id_Funcion <> " & ID_FUNCION_OTROS_AGENTES).Length = 1 Then
                Dim lblName As WinLabel
                lblName = New WinLabel()
                lblName.AllowChangeColor = False
                lblName.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left), AnchorStyles)
                lblName.BackColor = SystemColors.Window
                lblName.BorderStyle = BorderStyle.None
                lblName.Font = New Font("Tahoma", 10.0!)
                lblName.Location = New Point(iX, 17)
                lblName.Multiline = False
                ' The label's name carries the function id, which is how GetFuncionSeleccionada
                ' finds the function when no radio buttons exist.
                lblName.Name = PREFIJO_NOMBRE_LABEL & m_dtFunciones.Select("Id_Funcion <> " & ID_FUNCION_OTROS_TECNICOS & " AND Id_Funcion <> " & ID_FUNCION_OTROS_AGENTES)(0).Item("Id_Funcion")
                lblName.ReadOnly = True
                lblName.ResourceKeyForTooltip = Nothing
                lblName.Size = New Size(700, 16)
                lblName.TabIndex = 19
                lblName.TabStop = False
                lblName.Text = "Función: " & m_dtFunciones.Select("Id_Funcion <> " & ID_FUNCION_OTROS_TECNICOS & " AND Id_Funcion <> " & ID_FUNCION_OTROS_AGENTES)(0).Item("Nombre")
                m_MefrmFormCertificadosCliente.grpSelFuncion.Controls.Add(lblName)
            Else
                ' An empty filter with sort "Id_Funcion" returns every row in ascending id order,
                ' so the buttons run left to right by id.
                For Each drFuncion As DataRow In m_dtFunciones.Select("", "Id_Funcion")
                    Dim rbtFuncion As WinRadioButton
                    If drFuncion.Item("Id_Funcion") = ID_FUNCION_OTROS_TECNICOS OrElse drFuncion.Item("Id_Funcion") = ID_FUNCION_OTROS_AGENTES Then
                    Else
                        rbtFuncion = New WinRadioButton
                        rbtFuncion.AutoSize = True
                        rbtFuncion.FlatStyle = FlatStyle.System
                        rbtFuncion.Font = New Font("Tahoma", 10.0!)
                        ' Each button starts to the right of the previous one: x = 6 + the running
                        ' sum of widths plus 5 px gaps. For example, widths 80 and 95 give x = 6,
                        ' 91 and 191.
                        rbtFuncion.Location = New Point(iX + iY, 17)
                        rbtFuncion.Name = PREFIJO_NOMBRE_RADIOBUTTONS & drFuncion.Item("Id_Funcion")
                        rbtFuncion.ResourceKeyForTooltip = Nothing
                        rbtFuncion.Size = New Size(70, 22)
                        rbtFuncion.TabIndex = 17
                        rbtFuncion.Text = drFuncion.Item("Nombre")
                        rbtFuncion.UseVisualStyleBackColor = True
                        ' Only the first created button is checked, and it is checked before its
                        ' handler is attached, so building the group does not trigger a refresh.
                        If bChecked Then
                            rbtFuncion.Checked = True
                            bChecked = False
                        Else
                            rbtFuncion.Checked = False
                        End If
                        m_MefrmFormCertificadosCliente.grpSelFuncion.Controls.Add(rbtFuncion)
                        ' Changing the selection raises CheckedChanged on both the button being
                        ' cleared and the one being set, so each change refreshes twice.
                        AddHandler rbtFuncion.CheckedChanged, AddressOf Me.RefrescarCertificados
                        iY += rbtFuncion.Width + 5
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Loads the TIPOS_Documentos_Funciones_Colegiados table into m_dSetTipos in the current
    ''' resource language, keyed on id_funcion.
    ''' </summary>
    Private Sub CargarDsetTipos()
        Dim oCache As CacheBDCliente
        Try
            m_dSetTipos = New DataSet
            oCache = New CacheBDCliente
            oCache.DameTablaEnIdioma(m_dSetTipos, "TIPOS_Documentos_Funciones_Colegiados", "id_funcion", ResourcesPool.ActualLanguage)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Splits the Nifs column of the function's row on "|" and drops repeats; for example,
    ''' "X1|X2|X1" gives {X1, X2}. An id of -1 or an empty Nifs value returns an empty list rather
    ''' than Nothing.
    ''' </summary>
    Private Function GetNifsFuncion(ByVal iIdFuncionCarpeta As Integer) As ArrayList
        Dim arlNifs As ArrayList
        Dim strDevuelto As String()
        Dim sNifFuncion As String

        Try
            arlNifs = New ArrayList
            If iIdFuncionCarpeta <> -1 Then
                If m_dtFunciones.Select("Id_Funcion = " & iIdFuncionCarpeta)(0).Item("Nifs") <> "" Then
                    strDevuelto = m_dtFunciones.Select("Id_Funcion = " & iIdFuncionCarpeta)(0).Item("Nifs").ToString.Split(New Char() {"|"})
                    For Each sNifFuncion In strDevuelto
                        If Not arlNifs.Contains(sNifFuncion) Then
                            arlNifs.Add(sNifFuncion)
                        End If
                    Next
                End If
            End If

            Return arlNifs
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads the selected function id back from the control names, or returns -1 when none is
    ''' found. In the label case, any label whose name contains the label prefix is used, and the
    ''' last one found wins. In the radio case, the first checked button wins.
    ''' </summary>
    Private Function GetFuncionSeleccionada() As Integer
        Dim iIdFuncion As Integer = -1
        Dim lblFuncion As Gui.Forms.WinLabel
        Dim rbtFuncion As Gui.Forms.WinRadioButton
        Try
            If m_dtFunciones.Select("Id_Funcion <> " & ID_FUNCION_OTROS_TECNICOS & " AND Id_Funcion <> " & ID_FUNCION_OTROS_AGENTES).Length = 1 Then
                For Each ctlControl As Control In m_MefrmFormCertificadosCliente.grpSelFuncion.Controls
                    If TypeOf ctlControl Is Gui.Forms.WinLabel Then
                        lblFuncion = CType(ctlControl, Gui.Forms.WinLabel)
                        If lblFuncion.Name.Contains(PREFIJO_NOMBRE_LABEL) Then
                            iIdFuncion = CInt(lblFuncion.Name.Replace(PREFIJO_NOMBRE_LABEL, ""))
                        End If
                    End If
                Next
            Else
                For Each ctlControl As Control In m_MefrmFormCertificadosCliente.grpSelFuncion.Controls
                    If TypeOf ctlControl Is Gui.Forms.WinRadioButton Then
                        rbtFuncion = CType(ctlControl, Gui.Forms.WinRadioButton)
                        If rbtFuncion.Checked Then
                            iIdFuncion = CInt(rbtFuncion.Name.Replace(PREFIJO_NOMBRE_RADIOBUTTONS, ""))
                            Exit For
                        End If
                    End If
                Next
            End If
            Return iIdFuncion
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' With exactly one row selected, it reloads that certificate from the current user's personal
    ''' store and stores the certificate, its entity and token details on the form. It then sets
    ''' DialogResult to OK and returns True. Otherwise it shows a message and returns False, leaving
    ''' the dialog open.
    ''' </summary>
    Friend Function WinButtonAceptar_Click() As Boolean
        Dim oCertificadoTORTAFEN As New CertificadoTORTAFENServidor
        Dim dsetAgentes As DataSet
        Dim iIdEntidad As Integer = -1
        Dim oAuth As Authentication
        Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Dim sDNI As String
        Dim oEntidad As SolteVan.ComponentesDeServidor.Entidad

        Try
            If m_MefrmFormCertificadosCliente.listViewCertificados.SelectedItems.Count = 1 Then
                Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
                store.Open(OpenFlags.MaxAllowed)
                If m_MefrmFormCertificadosCliente.listViewCertificados.SelectedIndices.Count > 0 Then

                    ' The Indice column is used as a position in the store's Certificates
                    ' collection. The chosen certificate is therefore only the listed one while
                    ' the store keeps the order it had when the list was filled.
                    m_MefrmFormCertificadosCliente.m_oCert = store.Certificates(CInt(m_MefrmFormCertificadosCliente.listViewCertificados.SelectedItems.Item(0).SubItems(Columnas.Indice).Text))
                    m_MefrmFormCertificadosCliente.m_iEntidadCertificadora = CInt(m_MefrmFormCertificadosCliente.listViewCertificados.SelectedItems.Item(0).SubItems(Columnas.IdEntidadCertificadora).Text)
                    If m_bColegiados Then
                        sDNI = m_MefrmFormCertificadosCliente.listViewCertificados.SelectedItems.Item(0).SubItems(Columnas.DNI).Text
                        oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
                        dsetAgentes = New DataSet
                        oDoc.DameAgentesDocumento(Nothing, dsetAgentes, m_iIdExpediente, m_iIdDocumento)
                        oEntidad = New SolteVan.ComponentesDeServidor.Entidad
                        ' The selected row's DNI, trimmed, is looked up as an entity NIF. When no
                        ' entity matches, -1 is stored as the entity id.
                        If Not oEntidad.ExisteNIF(sDNI.Trim, iIdEntidad) Then
                            iIdEntidad = -1
                        End If

                        m_MefrmFormCertificadosCliente.m_iIdEntidad = iIdEntidad
                    Else
                        m_MefrmFormCertificadosCliente.m_iIdEntidad = -1
                    End If
                    oAuth = New Authentication
                    ' Only the first token certificate's serial is compared with the row's serial
                    ' text. No token or a different serial leaves m_bCertificadoEstaEnToken False.
                    If oAuth.IsTokenInserted AndAlso oAuth.GetTokenCertificateSerialNumber(0) = CType(m_MefrmFormCertificadosCliente.listViewCertificados.SelectedItems.Item(0).SubItems(Columnas.NumeroSerie).Text, String) Then
                        m_MefrmFormCertificadosCliente.m_bCertificadoEstaEnToken = True
                    Else
                        m_MefrmFormCertificadosCliente.m_bCertificadoEstaEnToken = False
                    End If
                End If
                ' Setting DialogResult on a modally shown form closes it with that result.
                CType(m_MefrmFormCertificadosCliente, Form).DialogResult = DialogResult.OK
                Return True
            Else
                ' Distinguishes a list with nothing selected from a list with nothing to select.
                If m_MefrmFormCertificadosCliente.listViewCertificados.Items.Count > 0 Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarCertificado"))
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoHayCertificadosDisponibles"))
                End If
                Return False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dsetAgentes = Nothing
            oDoc = Nothing
            oEntidad = Nothing
            oAuth = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Remembers the selection for RellenarListViewCertificados. A change that leaves nothing
    ''' selected keeps the previous row remembered.
    ''' </summary>
    Friend Sub listViewCertificados_SelectedIndexChanged()
        Try
            If m_MefrmFormCertificadosCliente.listViewCertificados.SelectedItems.Count > 0 Then
                m_itemCertificadoSeleccionado = m_MefrmFormCertificadosCliente.listViewCertificados.SelectedItems(0)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_MefrmFormCertificadosCliente.Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Opens contextual help by building base + path + a query with Formulario, Seccion and
    ''' IdEntidadUsuario. NumColegiado is added only when the user's colegiado number is positive.
    ''' For example, form F, section S, entity 7 and number 0 give
    ''' "?Formulario=F&amp;Seccion=S&amp;IdEntidadUsuario=7". Process.Start hands the URL to the
    ''' shell.
    ''' </summary>
    Friend Sub picHelp_Click(ByVal iSeccion As ComponentesDeServidor.Constantes.SeccionesAyudaContextual)

        Try
            Dim sUrlAyuda As String
            Dim iIdEntidadUsuario As Integer
            Dim sFormId As String
            Dim sSeccion As String


            sUrlAyuda = ConfigurationSettings.AppSettings.Get("UrlBaseAyudaContextual")
            sUrlAyuda = sUrlAyuda & ConfigurationSettings.AppSettings.Get("UrlAyudaContextual")
            sFormId = m_MefrmFormCertificadosCliente.Name
            sSeccion = iSeccion.ToString
            iIdEntidadUsuario = EstadoDeUsuario.IdEntidadUsuario

            Dim oArq As Arquitecto
            Dim iNumCol As Integer
            oArq = New Arquitecto
            iNumCol = oArq.GetIdColegiadoActualFromIdEntidad(iIdEntidadUsuario)
            sUrlAyuda = sUrlAyuda & "?Formulario=" & sFormId
            sUrlAyuda = sUrlAyuda & "&Seccion=" & sSeccion
            sUrlAyuda = sUrlAyuda & "&IdEntidadUsuario=" & iIdEntidadUsuario.ToString
            If iNumCol > 0 Then
                sUrlAyuda = sUrlAyuda & "&NumColegiado=" & iNumCol.ToString
            End If

            Process.Start(sUrlAyuda)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Unfiltered listing, limited only by the DNI and serial given to the constructor and by the
    ''' form's m_bMostrarSinFiltrar flag. No rows are ever skipped for the signing policy, because
    ''' False is passed to the fill.
    ''' </summary>
    Private Sub ObteneryMostrarCertificadosValidos()
        Dim oCertificados As New CertificadoTORTAFEN
        Dim dSetCertificados As DataSet
        Try
            dSetCertificados = New DataSet
            dSetCertificados = oCertificados.GetCertificadosValidos(m_sDNI, m_sNumeroSerie, -1, m_MefrmFormCertificadosCliente.m_bMostrarSinFiltrar)

            ' Errors while clearing the list are ignored, so the fill still runs.
            Try
                m_MefrmFormCertificadosCliente.listViewCertificados.Items.Clear()
            Catch ex As Exception
            End Try
            If Not m_bFormLoad Then
                ' Column widths are set only before Load finishes, so later refreshes keep the
                ' user's resizing.
                m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.NumeroSerie).Width = 140
                m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.CA).Width = 200
                m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.Nombre).Width = 210
                m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.DNI).Width = 82
                m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.FechaFin).Width = 85
            End If

            If dSetCertificados IsNot Nothing AndAlso dSetCertificados.Tables.Count > 0 Then
                RellenarListViewCertificados(dSetCertificados, False)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCertificados = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Lists only the certificates of the given NIFs, applying the signing policy. When nothing
    ''' remains to show, it shows a red message in place of the list.
    ''' </summary>
    Private Sub ObteneryMostrarCertificadosValidos(ByVal oNifs As ArrayList)
        Dim oCertificados As New CertificadoTORTAFEN
        Dim dSetCertificados As DataSet
        Dim dtCertificados As New DataTable
        Try
            If m_MefrmFormCertificadosCliente.listViewCertificados IsNot Nothing Then
                dSetCertificados = New DataSet
                dSetCertificados = oCertificados.GetCertificadosValidos(oNifs)

                m_MefrmFormCertificadosCliente.LabelCertificados.Visible = False
                m_MefrmFormCertificadosCliente.listViewCertificados.Items.Clear()
                If Not m_bFormLoad Then
                    m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.NumeroSerie).Width = 140
                    m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.CA).Width = 200
                    m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.Nombre).Width = 220
                    m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.DNI).Width = 82
                    m_MefrmFormCertificadosCliente.listViewCertificados.Columns(Columnas.FechaFin).Width = 85
                End If

                If dSetCertificados IsNot Nothing AndAlso dSetCertificados.Tables.Count > 0 AndAlso dSetCertificados.Tables(0).Rows.Count > 0 Then
                    RellenarListViewCertificados(dSetCertificados, m_bNecesitaCumplirPoliticaFirma)
                    ' Every row can be dropped as TORTAFEN under the signing policy. That leaves
                    ' the list empty even though the data set had rows, so the same message is
                    ' shown as for no data.
                    If m_MefrmFormCertificadosCliente.listViewCertificados.Items.Count = 0 Then
                        m_MefrmFormCertificadosCliente.listViewCertificados.Items.Clear()
                        If m_bActivarTraza Then
                            m_MefrmFormCertificadosCliente.LabelCertificados.Text = ResourcesPool.GetString("TextNoExisteCertificadoFuncion")
                        Else
                            m_MefrmFormCertificadosCliente.LabelCertificados.Text = ResourcesPool.GetString("TextNoExisteCertificadoAgentesDocumento")
                        End If
                        m_MefrmFormCertificadosCliente.LabelCertificados.ForeColor = Color.Red
                        m_MefrmFormCertificadosCliente.LabelCertificados.Visible = True
                    End If
                Else
                    m_MefrmFormCertificadosCliente.listViewCertificados.Items.Clear()
                    If m_bActivarTraza Then
                        m_MefrmFormCertificadosCliente.LabelCertificados.Text = ResourcesPool.GetString("TextNoExisteCertificadoFuncion")
                    Else
                        m_MefrmFormCertificadosCliente.LabelCertificados.Text = ResourcesPool.GetString("TextNoExisteCertificadoAgentesDocumento")
                    End If
                    m_MefrmFormCertificadosCliente.LabelCertificados.ForeColor = Color.Red
                    m_MefrmFormCertificadosCliente.LabelCertificados.Visible = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Adds one list row per certificate row of the first table, then restores the user's previous
    ''' selection if it is still there.
    ''' </summary>
    Private Sub RellenarListViewCertificados(ByVal dSetCertificados As DataSet, ByVal bNecesitaCumplirPoliticaFirma As Boolean)
        Dim data As DataRow
        Dim itemLV As ListViewItem
        Dim subitemIndice As ListViewItem.ListViewSubItem
        Dim subitemEntidad As ListViewItem.ListViewSubItem
        Dim subitemCA As ListViewItem.ListViewSubItem
        Dim subitemNo As ListViewItem.ListViewSubItem
        Dim subitemNI As ListViewItem.ListViewSubItem
        Dim subitemSN As ListViewItem.ListViewSubItem


        Try
            For Each data In dSetCertificados.Tables(0).Rows
                ' The skip test reads the m_bNecesitaCumplirPoliticaFirma field, not the
                ' bNecesitaCumplirPoliticaFirma parameter.
                If m_bNecesitaCumplirPoliticaFirma AndAlso data.Item("IdEntidadCertificadora") = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN Then
                Else
                    ' The item text and its Name are both the certificate name. The Name is the
                    ' key used later by Find and by the keyed reselection.
                    itemLV = New ListViewItem(data.Item("nombre").ToString, ConfiguraImagen(CType(data.Item("identidadcertificadora"), ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas)))
                    itemLV.Name = data.Item("nombre").ToString

                    subitemCA = New ListViewItem.ListViewSubItem(itemLV, data.Item("ca").ToString)
                    subitemCA.Text = data.Item("ca").ToString

                    subitemSN = New ListViewItem.ListViewSubItem(itemLV, data.Item("sn").ToString)
                    subitemSN.Text = data.Item("sn").ToString

                    subitemNI = New ListViewItem.ListViewSubItem(itemLV, data.Item("dni").ToString())
                    subitemNI.Text = data.Item("dni").ToString()

                    subitemNo = New ListViewItem.ListViewSubItem(itemLV, data.Item("FechaFin").ToString)
                    subitemNo.Text = data.Item("FechaFin").ToString

                    subitemIndice = New ListViewItem.ListViewSubItem(itemLV, data.Item("indice").ToString)
                    subitemIndice.Text = data.Item("indice").ToString

                    subitemEntidad = New ListViewItem.ListViewSubItem(itemLV, data.Item("IdEntidadCertificadora").ToString)
                    subitemEntidad.Text = data.Item("IdEntidadCertificadora").ToString


                    ' The AddRange order must match Columnas 1 to 6, because other methods read
                    ' subitems by those indices.
                    itemLV.SubItems.AddRange(New ListViewItem.ListViewSubItem() {subitemCA, subitemNI, subitemSN, subitemNo, subitemIndice, _
                                                                                 subitemEntidad})

                    m_MefrmFormCertificadosCliente.listViewCertificados.Items.Add(itemLV)
                End If

            Next

            If m_MefrmFormCertificadosCliente.listViewCertificados.Items.Count > 0 Then
                ' With no remembered row, the first item is selected. A remembered row is
                ' reselected only when exactly one item carries its Name, and is forgotten
                ' otherwise. For example, two certificates with the same name give two matches, so
                ' the remembered selection is dropped.
                If m_itemCertificadoSeleccionado Is Nothing Then
                    m_MefrmFormCertificadosCliente.listViewCertificados.Items(0).Selected = True
                Else
                    If m_MefrmFormCertificadosCliente.listViewCertificados.Items.Find(m_itemCertificadoSeleccionado.Name, False).Length = 1 Then
                        m_MefrmFormCertificadosCliente.listViewCertificados.Items(m_itemCertificadoSeleccionado.Name).Selected = True
                    Else
                        m_itemCertificadoSeleccionado = Nothing
                    End If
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
    ''' Maps a certifying entity to its list icon. A value matching no Case falls through and
    ''' returns the Integer default 0, which is Imagenes.Colegiado.
    ''' </summary>
    Private Function ConfiguraImagen(ByVal iEntidadCertificadora As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas) As Integer
        Try

            Select Case iEntidadCertificadora
                Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN
                    Return Imagenes.TORTAFEN
                Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.FNMT
                    Return Imagenes.FNMT
                Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.DNIe
                    Return Imagenes.DNIe
                Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.FirmaProfesional
                    Return Imagenes.FirmaProfesional
                Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.Camerfirma
                    Return Imagenes.Camerfirma
                Case ComponentesDeServidor.Constantes.TiposEntidadesCertificadorasReconocidas.OtrosCertificados
                    Return Imagenes.Certificado
            End Select

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' m_bActivarTraza is read from ActivarTraza in Load. m_bFormLoad stays False until the first
    ''' Load completes, which gates the column-width setup.
    ''' </summary>
    Private m_bActivarTraza As Boolean
    Private m_bFormLoad As Boolean

#Region "Thread"
    ''' <summary>
    ''' Skips the first pass because Load has already filled the list. Every interval after that, it
    ''' runs the refresh on the form's thread without the wait cursor. An exception in one pass is
    ''' swallowed so the loop keeps going.
    ''' </summary>
    Private Sub RefreshThread()
        Dim primeraVuelta As Boolean = True

        Try
            While m_bRunRefreshThread
                If Not primeraVuelta Then
                    Try
                        ' RefrescarCertificados touches the form's controls, so it runs on the form's thread.
                        m_MefrmFormCertificadosCliente.Invoke(New Action(Of Boolean)(AddressOf Me.RefrescarCertificados), False)
                    Catch ex As Exception
                    End Try
                End If
                primeraVuelta = False
                ' The interval is held in seconds; for example, 2 gives a 2000 ms sleep.
                Thread.Sleep(sleep_time_thread * 1000)
            End While

        Catch ex As LogSavedException
            ' Errors escaping the loop are shown from this background thread and end it.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the flag before starting. A new thread is created only when none is alive, so a second
    ''' call does not start a second loop.
    ''' </summary>
    Private Sub ArrancarHiloRefresco()
        m_bRunRefreshThread = True

        If m_oThreadRefresh Is Nothing OrElse Not m_oThreadRefresh.IsAlive Then
            m_oThreadRefresh = New Thread(AddressOf RefreshThread)
            m_oThreadRefresh.Start()
        End If

    End Sub

    ''' <summary>
    ''' Only clears the flag. The loop ends at its next check, up to one interval later, and a
    ''' refresh already in progress still completes.
    ''' </summary>
    Friend Sub PararHilo()
        Try
            m_bRunRefreshThread = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

End Class
