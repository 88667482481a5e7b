Option Strict Off
Option Explicit On
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Seguridad


''' <summary>
''' Connects the user control to the form logic. It wires events, loads the texts, starts the
''' user session and sets the initial range and filter.
''' </summary>
Public Class FormAvisosActuacionesPendientesRegistroFechasUserControlCode

    '<INICIO_VARIABLES_DE_ACCESO>
    Private WithEvents ctrlEvents As FormAvisosActuacionesPendientesRegistroFechasUserControlEvents

    Private m_oCtrl As FormAvisosActuacionesPendientesRegistroFechasUserControl

    '<FIN_VARIABLES_DE_ACCESO>

    Public Sub New(ByRef ctrlUCEntidad As FormAvisosActuacionesPendientesRegistroFechasUserControl)

        MyBase.New()

        Try

            m_oCtrl = ctrlUCEntidad

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub Form_Load()

        Dim oForm As FormAvisosActuacionesPendientesRegistroFechas

        Try

            ' ParentForm must be a FormAvisosActuacionesPendientesRegistroFechas. Under Option
            ' Strict Off the cast happens at run time and fails for any other host form.
            oForm = Me.m_oCtrl.ParentForm

            ' This new instance is used only for event wiring and the initial defaults.
            ' GenerarListado goes through ParentForm.NavigationCodeForm instead.
            Dim oCode As New FormAvisosActuacionesPendientesRegistroFechasCode(oForm)

            Dim oResourcesPool As ResourcesPool

            ' The steps below run in this sequence: events are wired, texts loaded and the
            ' session started, and only then are the dates and filter set.
            oResourcesPool = New ResourcesPool("SolteVan.EvlaRex", ResourcesPool.TypeOfResourcesFile.Text)

            'ACCIONES RELACIONADAS CON EL CONTROLADOR "ctrlEvents"

            'ASIGNAR UN OBJETO AL EVENTO
            Me.ctrlEvents = New FormAvisosActuacionesPendientesRegistroFechasUserControlEvents(oCode)

            'REALIZAR TRADUCCIONES
            Me.ChangeLanguage(oResourcesPool)

            'Autenticacion del usuario 
            EstadoDeUsuario.IniciarSesionEnUsuario()

            'Inicializamos las fechas y las opciones del listado
            oCode.FechasListado()

            oResourcesPool = Nothing
            oCode = Nothing

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    'opcion de menú "Parametrización/Generar Avisos de Visado a Registro"
    Friend Sub GenerarListado()

        Try

            'Generamos el Listado de AvisosPendientes
            Me.m_oCtrl.ParentForm.NavigationCodeForm.ListadoPendientes()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub
    ' Cambia el idioma.
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try


            oMultiLanguage.LightLoad(Me.m_oCtrl)

            ' This clears only the method's own copy of the reference. Because the parameter
            ' is ByVal, the caller's variable is left as it was.
            oMultiLanguage = Nothing

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

End Class
