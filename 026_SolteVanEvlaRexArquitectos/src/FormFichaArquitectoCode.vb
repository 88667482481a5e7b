' Drives the architect record form: the constructor stores the form, and the load routine fills
' the lookup combos, then either shows an existing member read-only or prepares a blank record for
' entry, depending on whether the form's IdColegiado is nonzero. The member's photo and signature
' are each downloaded on a background thread from a URL built from application settings and the
' shown member id, then handed to the UI thread through Invoke. The id must be set before those
' threads start, since they read it. The TORNERA constant switches the load between hiding fields
' and checking linked queries, and adds extra defaults in both modes.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos.FormFichaArquitecto
Imports Gui.Forms
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports Gui


Partial Public Class FormFichaArquitectoCode
    'Interface
    Private m_frmMeFormFichaArquitecto As FormFichaArquitecto
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' The load routine calls CalcularIdColegiadosSegunTipo only while this is False.
    ''' </summary>
    Private m_bTaCargadosIds As Boolean
    ''' <summary>
    ''' Id of the member on screen, copied from the form's IdColegiado during load; both download
    ''' threads put it into the file name they request.
    ''' </summary>
    Private m_iIdColegiadoMostrado As Integer
    ''' <summary>
    ''' On the new-record path its value is written into the number text box, so it reads 0 if it
    ''' was never assigned.
    ''' </summary>
    Private m_iIdColegiado As Integer
    Private m_iIdColegiadoSociedad As Integer
    Private m_iIdColegiadoHabilitado As Integer
    Private m_iIdColegiadoSociedadProfesional As Integer
    Private m_iIdColegiadoSociedadMultidisciplinar As Integer
    Private m_dSetColegiado As DataSet
    Private m_dSetDomTelMails As DataSet
    Private m_bYaCambioModoView As Boolean
    ''' <summary>
    ''' Written by the photo download thread and read on the UI thread by MostrarFotoColegiado,
    ''' which Invoke runs only after the assignment is complete.
    ''' </summary>
    Private m_bitmapFotoColegiado As Bitmap
    ''' <summary>
    ''' Written by the signature download thread and read on the UI thread by MostrarFirmaColegiado,
    ''' in the same order as the photo.
    ''' </summary>
    Private m_bitmapFirmaColegiado As Bitmap
    ''' <summary>
    ''' Cleared at the start of load and set again only at its very end, so it stays False if any
    ''' loading step throws.
    ''' </summary>
    Private m_bLanzarEventos As Boolean
    ''' <summary>
    ''' Language taken from the resource pool once, at construction.
    ''' </summary>
    Private m_iCurrentLanguage As Integer
    Private m_bLenguajeCargado As Boolean
    Private m_bHaHabidoCambio As Boolean
    Private m_bSuspendidoSancionado As Boolean
    Private m_bPagoContado As Boolean


    Private Const SEXO_HOMBRE As String = "H"
    Private Const SEXO_MUJER As String = "M"
    ''' <summary>
    ''' Names of the lookup tables that hold the type and status lists.
    ''' </summary>
    Private Const TIPOS_ARQ_ESTATUS_LABORAL As String = "Tipos_Arq_Estatus_Laboral"
    Private Const TIPOS_ARQ_ESTATUS_COLEGIAL As String = "Tipos_Arq_Estatus_Colegial"
    Private Const TIPOS_ARQ_COLEGIADOS As String = "Tipos_Arq_Colegiados"
    Private Const DATOS_ENTIDADES_COLEGIOS As String = "Datos_Entidades_Colegios"
    Private Const DATOS_ENTIDADES_COLEGIOS_DELEGACIONES As String = "Datos_Entidades_Colegios_Delegaciones"
    Private Const TIPOS_GESTION_COBRO As String = "Tipos_Gestion_Cobro"
    Private Const TIPOS_ARQ_BAJAS_ESTATUS_COLEGIAL As String = "TIPOS_ARQ_Bajas_Estatus_Colegial"
    Private Const TIPOS_ARQ_ESTATUS_PAGOS As String = "TIPOS_ARQ_Estatus_Pagos"

    Private Const NUMERO_REGISTROS_POR_PAGINA As Integer = 25

    Private Const KEY_NUEVO As String = "nuevo"
    Private Const KEY_EXISTENTE As String = "existente"

    ''' <summary>
    ''' Table names inside the member DataSet; load reads row 0 of the Entidades table to get the
    ''' entity id.
    ''' </summary>
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_COLEGIADOS As String = "Colegiados"
    Private Const TABLA_PERSONAS As String = "Personas"
    Private Const TABLA_ORAGANISMOS As String = "Organismos"
    Private Const TABLA_NUM_COLEGIADOS As String = "NumeroColegiados"


    ''' <summary>
    ''' Column names used to read and write member data in those tables.
    ''' </summary>
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_APELLIDO1 As String = "Apellido1"
    Private Const CAMPO_APELLIDO2 As String = "Apellido2"
    Private Const CAMPO_NACIMIENTO As String = "Fecha_Nacimiento"
    Private Const CAMPO_SEXO As String = "Sexo"
    Private Const CAMPO_EMPLEADO As String = "EsEmpleado"
    Private Const CAMPO_ARQUITECTO As String = "EsArquitecto"
    Private Const CAMPO_ENCARGANTE As String = "EsEncargante"
    Private Const CAMPO_ID_COLEGIADO As String = "Id_Colegiado"
    Private Const CAMPO_ID_TIPO_COLEGIADO As String = "Id_Tipo_Colegiado"
    Private Const CAMPO_ID_RESIDENCIA As String = "Id_Ultima_Residencia"
    Private Const CAMPO_FECHA_PRIMERA_ALTA As String = "Fecha_Primera_Alta"
    Private Const CAMPO_NUMCONSEJOSUP As String = "NumConsejoSup"
    Private Const CAMPO_ID_COLEGIO_ORIGEN As String = "Id_Colegio_Origen"
    Private Const CAMPO_CODIGO_ORIGEN As String = "Codigo_Origen"
    Private Const CAMPO_GESTIO_COBRO As String = "Id_Gestion_Cobro"
    Private Const CAMPO_EXTRANJERO As String = "Extranjero"
    Private Const CAMPO_HABILITADO As String = "Id_Estatus_Habilitado"
    Private Const CAMPO_ID_ESTATUS_LABORAL As String = "Id_Estatus_Laboral"
    Private Const CAMPO_ID_ESTATUS_COLEGIAL As String = "Id_Estatus_Colegial"
    Private Const CAMPO_ID_TIPO_CAMBIO As String = "Id_Tipo_Cambio"
    Private Const CAMPO_ID_ESTATUS_PAGOS As String = "Id_Estatus_Pagos"
    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const CAMPO_ID_COLEGIADO_ACTUAL As String = "Id_Colegiado_Actual"

    Public Event FormShow As FormShowEventHandler

#Region " Constructor "

    ''' <summary>
    ''' Keeps the form reference and the current language; nothing is loaded until
    ''' FormFichaArquitecto_Load runs.
    ''' </summary>
    Public Sub New(ByRef frmFormFichaArquitecto As Arquitectos.FormFichaArquitecto)

        MyBase.New()

        Try

            Me.m_frmMeFormFichaArquitecto = frmFormFichaArquitecto
            m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage

        Catch OExLogSave As Generic.Log.LogSavedException

            ' LogSavedException means the error has already been logged, so it is passed on
            ' unchanged. Any other exception is logged once and replaced by LogSavedException.
            ' Every method in this class follows this pattern, except the worker threads, which only log.
            Throw OExLogSave

        Catch Ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

#End Region

#Region " Métodos Formulario "

    ''' <summary>
    ''' Chooses between two modes from the form's IdColegiado: a nonzero id loads that member and
    ''' shows it in View mode, while 0 opens an empty record in Edit mode with fixed defaults. The
    ''' Stopwatch labels record how long each loading step takes.
    ''' </summary>
    Friend Sub FormFichaArquitecto_Load()

        Dim oStopw As New Generic.ServiceComponents.Stopwatch
        Dim oColegiado As Arquitecto

        Try

            ' Kept False until every control has been filled, then set back to True at the end of
            ' the routine.
            m_bLanzarEventos = False

            'Cargamos los combos
            If (m_bTaCargadosIds = False) Then
                ' Runs on the first load only, while the ids have not yet been worked out.
                CalcularIdColegiadosSegunTipo() 'y cargo el combo con los servicios..
            End If
            oStopw.Stop("FICHA ARQUITECTO: calcularIdColegiadosSegunTipo")

            oColegiado = New Arquitecto

            'y obtenemos el DataSet.
            If (Me.m_frmMeFormFichaArquitecto.IdColegiado <> 0) Then
                'ModoVisualización
                m_iIdColegiadoMostrado = m_frmMeFormFichaArquitecto.IdColegiado
                oStopw.Start()
                ' Fills m_dSetColegiado, which the next line needs: the entity id comes from row 0
                ' of its Entidades table, so an empty table would throw and end the load as a
                ' LogSavedException.
                CargarDataSetColegiado() 'ya hay un 102805
                oStopw.Stop("FICHA ARQUITECTO: cargar dataset colegiado")

                'Recuperamos el idEntidad
                m_frmMeFormFichaArquitecto.IdEntidad = m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0)(CAMPO_ID_ENTIDAD)

                'Actualizamos el formulario con el colegado en cuestión
                oStopw.Start()
                ' Must come after the DataSet is loaded and the entity id copied, because it reads
                ' from both.
                CargarDataSetColegiadoEnControles(True)
                oStopw.Stop("FICHA ARQUITECTO: cargar dset en controles")

                oStopw.Start()
                ' Addresses, phones and mails go into their controls in a separate step, after the
                ' main member data.
                CargarDataSetDomTelMailEnControles()
                oStopw.Stop("FICHA ARQUITECTO: cargar dset doms,tels y mails en controles")


                'Desactivamos los elementos del menu
                Me.m_frmMeFormFichaArquitecto.WinRoundPanel1.Enabled = False

                'Actualizamos el modo del formulario
                m_frmMeFormFichaArquitecto.SuspendLayout()
                ' The switch to View mode sits between SuspendLayout and ResumeLayout, so the form
                ' is laid out once rather than after each control changes.
                m_frmMeFormFichaArquitecto.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormFichaArquitecto.ResumeLayout()

                ' Printing envelopes and labels is enabled for an existing record; the new-record
                ' path disables the same two items.
                If (Not m_frmMeFormFichaArquitecto.WinMenuImprimirSobres Is Nothing) Then
                    m_frmMeFormFichaArquitecto.WinMenuImprimirSobres.Enabled = True
                    m_frmMeFormFichaArquitecto.WinMenuImprimirEtiquetas.Enabled = True
                End If

                ' When the loaded record leaves the collection combo empty, it falls back to value
                ' 1, the same default a new record gets.
                If (m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue Is Nothing) Then m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue = 1

                ' The TORNERA edition also gives defaults to delegation (0), situation (1) and
                ' state (1) when they are empty. It also marks the person as an architect and
                ' locks all three person-type boxes.
                If (ComponentesDeServidor.Constantes.TORNERA) Then
                    If (m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue Is Nothing) Then m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue = 0
                    If (m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue Is Nothing) Then m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue = 1
                    If (m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue Is Nothing) Then m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue = 1

                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked = True
                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Enabled = False
                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Enabled = False
                    m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Enabled = False
                End If

                ' Only existing members are checked for suspension and sanctions, and only after
                ' all their data is in the controls.
                Me.ComprobarSuspensionYSanciones()

            Else
                'Modo aparición
                Me.m_bYaCambioModoView = True
                ' A new record opens in Edit mode. The lines after it put selected controls back
                ' into View mode, so they cannot be edited.
                m_frmMeFormFichaArquitecto.ChangeDisplayMode(DisplayModes.Edit)

                ' The two member-number fields stay read-only, so the number in them is not typed
                ' in by hand.
                m_frmMeFormFichaArquitecto.textNumCol.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormFichaArquitecto.textNumColActual.ChangeDisplayMode(Gui.DisplayModes.View)

                ' The enabled-status box is the one field here that is set to Edit explicitly.
                m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.ChangeDisplayMode(Gui.DisplayModes.Edit)

                m_frmMeFormFichaArquitecto.textNumCol.ChangeDisplayMode(Gui.DisplayModes.View)
                'FIX: Problema al cargar un colegiado, pulsar nuevo persona e intentar sustituir el colegiado anterior por el nuevo: pillava el id del colegiado anterior y no su MaxId+1
                'Solucion: Anyadir '.ChangeDisplayMode(DisplayModes.View)' al campo Numero de Colegiado en 
                'tiempo de Alta.
                Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.Visible = False
                ' The organism panel is hidden and its type is fixed to TIPOS_NO_DEFINIDOS and
                ' locked, so a new record starts with no organism type.
                Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue = TiposOrganismos.TIPOS_NO_DEFINIDOS
                Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.ChangeDisplayMode(Gui.DisplayModes.View)
                m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = 1 'Arquitecto
                m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue = 1 'TipoPersonal

                ' Same TORNERA defaults as in view mode: only empty combos are given a value.
                If (ComponentesDeServidor.Constantes.TORNERA) Then
                    If (m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue Is Nothing) Then m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue = 0
                    If (m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue Is Nothing) Then m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue = 1
                    If (m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue Is Nothing) Then m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue = 1
                End If

                ' Shows m_iIdColegiado as the member number. The Integer becomes text by implicit
                ' conversion.
                m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text = m_iIdColegiado

                'Se debe establecer el check "Arquitecto" a activado y desactivado de cara a modificaciones.  
                m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked = CheckState.Checked
                ' CheckState.Checked on the line above becomes True when assigned to Checked, so
                ' the box starts ticked and can no longer be changed.
                m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Enabled = False
                'Se debe establecer el check "Empleado" en modo activado y desactivado de cara a modificaciones.  
                m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Enabled = False
                'Se debe establecer el check "Encargante" en modo activado y desactivado de cara a modificaciones.  
                m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Enabled = False

                If (Not m_frmMeFormFichaArquitecto.WinMenuImprimirSobres Is Nothing) Then
                    m_frmMeFormFichaArquitecto.WinMenuImprimirSobres.Enabled = False
                    m_frmMeFormFichaArquitecto.WinMenuImprimirEtiquetas.Enabled = False
                End If

                ' Outside TORNERA, SeleccionarValoresTrabajoUsuario runs after all the defaults
                ' above, so any value it selects replaces them.
                If (ComponentesDeServidor.Constantes.TORNERA = False) Then
                    SeleccionarValoresTrabajoUsuario()
                End If
            End If

            ' The training menu may not exist; when it does, it starts collapsed in both modes.
            If Not Me.m_frmMeFormFichaArquitecto.WXPMenuFormacion Is Nothing Then
                m_frmMeFormFichaArquitecto.WXPMenuFormacion.IsCollapsed = True
            End If

            ' The TORNERA edition hides fields; the other edition checks linked queries
            ' instead.
            If (ComponentesDeServidor.Constantes.TORNERA) Then
                OcultarInfoTorneRa()
            Else
                ComprobarConsultasVinculadas()
            End If

            ' Reached only if every step above succeeded.
            m_bLanzarEventos = True


        Catch OExLogSave As Generic.Log.LogSavedException
            Throw OExLogSave
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException

        Finally
            ' Cleared whether the load succeeded or failed.
            oColegiado = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Hides the fields the TORNERA edition leaves out: previous numbers, sex, person type,
    ''' observations, addresses, foreign and enabled flags, and collection management. It shrinks
    ''' the collegiate data group to fit what is left and hides the menu panel.
    ''' </summary>
    Private Sub OcultarInfoTorneRa()
        Try
            Me.m_frmMeFormFichaArquitecto.WinLabelNColAnteriores.Visible = False
            Me.m_frmMeFormFichaArquitecto.WinLabelColActual.Visible = False
            Me.m_frmMeFormFichaArquitecto.textNumCol.Visible = False

            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinLabelObservaciones.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinLabelSexo.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonMujer.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinLabelTipoPersona.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinLabelEdad.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Visible = False

            Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinLabelObservaciones.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Visible = False

            'Hacemos las nuevas modificaciones
            'Modificado 3-10-06 a petición de TORTAFEN para hacer el ajuste de campos que no nos son necesarios para el TORTAFEN
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Visible = False
            Me.m_frmMeFormFichaArquitecto.UcDirecciones1.Visible = False ' direcciones
            Me.m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Visible = False
            Me.m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Visible = False
            Me.m_frmMeFormFichaArquitecto.WinLabelGestionCobro.Visible = False
            Me.m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.Visible = False

            Me.m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinLabelNifDelegado.Visible = False
            ' With the collection controls hidden, a height of 68 closes the gap they leave in the
            ' group box.
            Me.m_frmMeFormFichaArquitecto.WinGroupBoxDColegiales.Height = 68
            Me.m_frmMeFormFichaArquitecto.WinRoundPanel1.Visible = False

        Catch OExLogSave As Generic.Log.LogSavedException
            Throw OExLogSave
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Starts the photo download on its own thread and returns at once; the image reaches the form
    ''' later through Invoke.
    ''' </summary>
    Private Sub CargarFotoColegiado()

        Dim oThreadHiloCargarFoto As System.Threading.Thread

        Try
            oThreadHiloCargarFoto = New System.Threading.Thread(AddressOf Me.HiloCargarFotoColegiado)
            ' As a background thread it does not keep the application running if the form closes
            ' while the download is still in progress.
            oThreadHiloCargarFoto.IsBackground = True
            oThreadHiloCargarFoto.Name = "HiloCargarFotoColegiado"
            oThreadHiloCargarFoto.Start()

        Catch OExLogSave As Generic.Log.LogSavedException
            Throw OExLogSave
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It builds the photo URL from settings and fetches it with a
    ''' WebRequest. It copies the bitmap and asks the UI thread to show it. A WebException shows the
    ''' no-photo image instead, and any other error is only logged.
    ''' </summary>
    Private Sub HiloCargarFotoColegiado()

        Dim bFotosAlta As Boolean
        Dim oStream As IO.Stream
        Dim oWR As Net.WebRequest
        Dim oResponse As Net.WebResponse
        Dim strExtensionFoto As String
        Dim strUriFoto As String
        Dim strPrefijoArchivoFoto As String
        Dim strURLFotosColegiado As String

        Try
            strURLFotosColegiado = System.Configuration.ConfigurationSettings.AppSettings("URLFotosColegiado")
            ' The CargarFotosAlta setting chooses between the two extension keys. A value that
            ' CBool cannot convert throws, the general handler only logs it, and the picture box
            ' is left unchanged.
            bFotosAlta = CBool(System.Configuration.ConfigurationSettings.AppSettings("CargarFotosAlta"))
            If bFotosAlta = True Then
                strExtensionFoto = System.Configuration.ConfigurationSettings.AppSettings("ExtensionFotosAlta")
            Else
                strExtensionFoto = System.Configuration.ConfigurationSettings.AppSettings("ExtensionFotosBaja")
            End If
            strPrefijoArchivoFoto = System.Configuration.ConfigurationSettings.AppSettings("PrefijoArchivoFoto")
            ' The URL is the parts joined with no separator. For example, a base ending in a
            ' slash, prefix "foto", id 102 and extension ".jpg" give base + "foto102.jpg". The
            ' base must therefore end with its own separator.
            strUriFoto = strURLFotosColegiado + strPrefijoArchivoFoto + Me.m_iIdColegiadoMostrado.ToString + strExtensionFoto

            oWR = Net.WebRequest.Create(strUriFoto)
            oResponse = oWR.GetResponse()
            'le asignamos un stream
            oStream = oResponse.GetResponseStream
            ' A GDI+ Bitmap built from a stream depends on that stream for its whole life. Copying
            ' it into a new Bitmap and disposing the original lets the Finally block close the
            ' stream and response safely.
            Using bmpDescarga As New Bitmap(oStream)
                m_bitmapFotoColegiado = New Bitmap(bmpDescarga)
            End Using
            ' Invoke runs MostrarFotoColegiado on the form's UI thread, because controls may only
            ' be changed there. If the form is already gone, Invoke fails and the general handler
            ' only logs the error.
            Me.m_frmMeFormFichaArquitecto.Invoke(New MethodInvoker(AddressOf Me.MostrarFotoColegiado))

        Catch oExcWeb As Net.WebException

            ' Covers a failed request, such as a missing file: the error response is closed and a
            ' placeholder image is shown. Any error from that Invoke is ignored.
            If (Not oExcWeb.Response Is Nothing) Then oExcWeb.Response.Close()
            Try
                'en vez de dejarlo en blanco ponemos una foto mostrando que si no hay foto y que habra q escanearla
                Me.m_frmMeFormFichaArquitecto.Invoke(New MethodInvoker(AddressOf Me.MostrarFotoNoDisponible))
            Catch ex As Exception
                'Se produce la excepcion por que no existe fichero foto.
            End Try

        Catch OExLogSave As Generic.Log.LogSavedException
            Throw OExLogSave

        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            ' Nothing on this thread can handle the error, so it is only logged.

        Finally

            ' Runs on success and on every error path, so the stream and response are closed
            ' whichever way the download ended.
            If (oStream Is Nothing = False) Then
                oStream.Close()
                oStream = Nothing
            End If
            If (oResponse Is Nothing = False) Then
                oResponse.Close()
                oResponse = Nothing
            End If
            If (oWR Is Nothing = False) Then
                oWR = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke; it stretches the downloaded photo to fill the picture
    ''' box.
    ''' </summary>
    Private Sub MostrarFotoColegiado()
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFotoCol.SizeMode = PictureBoxSizeMode.StretchImage
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFotoCol.Image = Me.m_bitmapFotoColegiado
    End Sub

    ''' <summary>
    ''' Runs on the UI thread when the photo request fails. It shows the no-photo resource image and
    ''' resets the cursor to the default.
    ''' </summary>
    Private Sub MostrarFotoNoDisponible()
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFotoCol.SizeMode = PictureBoxSizeMode.StretchImage
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFotoCol.Image = Generic.Resources.ResourcesPool.GetBitmap("imgFotoNoDisponiblePequena")
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFotoCol.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Starts the signature download the same way as the photo: on a named background thread,
    ''' returning at once.
    ''' </summary>
    Private Sub CargarFirmaColegiado()

        Dim oThreadHiloCargarFirma As System.Threading.Thread

        Try
            oThreadHiloCargarFirma = New System.Threading.Thread(AddressOf Me.HiloCargarFirmaColegiado)
            oThreadHiloCargarFirma.IsBackground = True
            oThreadHiloCargarFirma.Name = "HiloCargarFirmaColegiado"
            oThreadHiloCargarFirma.Start()

        Catch OExLogSave As Generic.Log.LogSavedException
            Throw OExLogSave
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the photo thread, but using the signature settings (URL, CargarFirmasAlta,
    ''' extensions, file prefix). The result is shown by MostrarFirmaColegiado, or by
    ''' MostrarFirmaVacia when the request fails.
    ''' </summary>
    Private Sub HiloCargarFirmaColegiado()

        Dim bFirmasAlta As Boolean
        Dim oStream As IO.Stream
        Dim oWR As Net.WebRequest
        Dim oResponse As Net.WebResponse
        Dim strExtensionFoto As String
        Dim strUriFoto As String
        Dim strPrefijoArchivoFirma As String
        Dim strURLFirmasColegiado As String

        Try
            strURLFirmasColegiado = System.Configuration.ConfigurationSettings.AppSettings("URLFirmasColegiado")
            bFirmasAlta = CBool(System.Configuration.ConfigurationSettings.AppSettings("CargarFirmasAlta"))
            If bFirmasAlta = True Then
                strExtensionFoto = System.Configuration.ConfigurationSettings.AppSettings("ExtensionFirmasAlta")
            Else
                strExtensionFoto = System.Configuration.ConfigurationSettings.AppSettings("ExtensionFirmasBaja")
            End If
            strPrefijoArchivoFirma = System.Configuration.ConfigurationSettings.AppSettings("PrefijoArchivoFirma")
            ' Built the same way as the photo URL: base, prefix, member id and extension joined
            ' with no separator.
            strUriFoto = strURLFirmasColegiado + strPrefijoArchivoFirma + Me.m_iIdColegiadoMostrado.ToString + strExtensionFoto

            oWR = Net.WebRequest.Create(strUriFoto)
            oResponse = oWR.GetResponse()
            'le asignamos un stream
            oStream = oResponse.GetResponseStream
            ' The bitmap is copied so the stream can be closed in Finally, as with the photo.
            Using bmpDescarga As New Bitmap(oStream)
                m_bitmapFirmaColegiado = New Bitmap(bmpDescarga)
            End Using
            Me.m_frmMeFormFichaArquitecto.Invoke(New MethodInvoker(AddressOf Me.MostrarFirmaColegiado))

        Catch oExcWeb As Net.WebException

            ' A failed request shows the empty-icon image instead of the signature; errors from
            ' that Invoke are ignored.
            If (Not oExcWeb.Response Is Nothing) Then oExcWeb.Response.Close()
            Try

                'en vez de dejarlo en blanco ponemos una foto mostrando que si no hay foto y que habra q escanearla
                Me.m_frmMeFormFichaArquitecto.Invoke(New MethodInvoker(AddressOf Me.MostrarFirmaVacia))
            Catch ex As Exception
                'Se produce la excepcion por que no existe fichero foto.
            End Try

        Catch OExLogSave As Generic.Log.LogSavedException
            Throw OExLogSave

        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            ' Nothing on this thread can handle the error, so it is only logged.

        Finally

            ' Closes the stream and response on every path.
            If (oStream Is Nothing = False) Then
                oStream.Close()
                oStream = Nothing
            End If
            If (oResponse Is Nothing = False) Then
                oResponse.Close()
                oResponse = Nothing
            End If
            If (oWR Is Nothing = False) Then
                oWR = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Only a loaded signature gets the hand cursor; MostrarFirmaVacia sets the cursor back to the
    ''' default.
    ''' </summary>
    Private Sub MostrarFirmaColegiado()
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFirmaCol.SizeMode = PictureBoxSizeMode.StretchImage
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFirmaCol.Image = Me.m_bitmapFirmaColegiado
        'habra q poner algo para saber que podemos pulsar en la firma para ampliarla
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFirmaCol.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Shows the empty-icon resource image in the signature box and clears the hand cursor, so an
    ''' empty signature does not look clickable.
    ''' </summary>
    Private Sub MostrarFirmaVacia()
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFirmaCol.SizeMode = PictureBoxSizeMode.StretchImage
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFirmaCol.Image = Generic.Resources.ResourcesPool.GetBitmap("imgIconoVacio")
        Me.m_frmMeFormFichaArquitecto.UcDatosPersona1.WinPictureBoxFirmaCol.Cursor = Cursors.Default
    End Sub

#End Region

End Class
