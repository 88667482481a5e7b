' Shows, in a dialog, the signers of a file and whether each one has already signed it. Each
' data-taking constructor stores the file name and signature data, sets the resource keys and
' passes the data to a FormFirmantesArchivoCode helper. On Load, the form switches the file name
' box to view mode and asks that helper to fill the signer list. The close button also goes
' through the helper. The two data-taking constructors pick the helper's mode: certificate id
' strings, or a list of entity ids with a signatures table.
Imports System
Imports System.Data
Imports Generic.Log
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades

Public Class FormFirmantesArchivo
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

#Region "Variables Globales"
    Private m_sNombreArchivo As String
    Private m_sIdCertificadosDeFirmaActuales As String
    Private m_sIdCertificadosDeFirmaTotales As String
    Private m_oMeFormCode As FormFirmantesArchivoCode
#End Region

#Region "Constructores"
    ''' <summary>
    '''   Constructor.
    ''' </summary>
    Public Sub New(ByVal sNombreArchivo As String, ByVal sIdCertificadosDeFirmaActuales As String, ByVal sIdCertificadosDeFirmaTotales As String)

        MyBase.New()

        'Inicializar el formulario.
        InitializeComponent()

        ' The fields are assigned before SetResourceKeys because it reads m_sNombreArchivo to fill
        ' the file name box.
        Try
            m_sNombreArchivo = sNombreArchivo
            m_sIdCertificadosDeFirmaActuales = sIdCertificadosDeFirmaActuales
            m_sIdCertificadosDeFirmaTotales = sIdCertificadosDeFirmaTotales

            'Asigna las clave de los controles y los mensajes
            SetResourceKeys()

            'Crear la clase auxiliar de código
            Me.m_oMeFormCode = New FormFirmantesArchivoCode(Me, sNombreArchivo, sIdCertificadosDeFirmaActuales, sIdCertificadosDeFirmaTotales)

        Catch oLogEx As LogSavedException
            ' A LogSavedException has already been logged, so it passes through untouched. Any
            ' other error is logged remotely and replaced by a LogSavedException so callers don't
            ' log it again.
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    '''   Constructor.
    ''' </summary>
    Public Sub New(ByVal sNombreArchivo As String, ByVal oColsFirmantes As ArrayList, ByVal dtFirmas As DataTable)

        MyBase.New()

        'Inicializar el formulario.
        InitializeComponent()

        ' Only the file name is kept on the form in this mode; the signer ids and signatures table
        ' go straight to the helper.
        Try
            m_sNombreArchivo = sNombreArchivo

            'Asigna las clave de los controles y los mensajes
            SetResourceKeys()

            'Crear la clase auxiliar de código
            Me.m_oMeFormCode = New FormFirmantesArchivoCode(Me, sNombreArchivo, oColsFirmantes, dtFirmas)

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Sets up only the designer controls. No file name, resource keys or helper are assigned here.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

    End Sub


#End Region

#Region "SetResourceKeys"
    ''' <summary>
    '''     Asigna las clave de los controles y los mensajes
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextFirmantes"
            Me.WinLabelTitulo.ResourceKeyForText = "TextFirmantes"

            ' Wraps the name in double quotes, so informe.pdf is shown as "informe.pdf".
            Me.WinTextBoxFichero.Text = """" & Me.m_sNombreArchivo & """"
            Me.WinButtonCerrar.ResourceKeyForText = "TextCerrar"

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "Button Click"

    Protected Sub WinButtonCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCerrar.Click
        Try
            Me.m_oMeFormCode.WinButtonCerrar_Click()

        Catch oLogEx As LogSavedException
            ' This handler is the top of a UI event, so errors are shown to the user instead of
            ' rethrown. An error that was already logged shows its own message.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Form Load"
    ''' <summary>
    '''    Cuando se carga el formulario
    ''' </summary>
    Protected Sub FormFirmantesArchivo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            'Indico que el control (textbox) no edita, es decir, carece de barra de scroll.
            Me.WinTextBoxFichero.ChangeDisplayMode(Gui.DisplayModes.View)

            ' Filling the list relies on the helper built by one of the data-taking constructors.
            Me.m_oMeFormCode.LoadListViewFirmantes()

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

End Class
