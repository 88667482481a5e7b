Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports System.Xml

' The updater of the application. The callers name it from the root namespace (Global.AppUpdater),
' so it is declared outside any namespace.

''' <summary>How an update is detected. Every mode reads the server's manifest (UpdateUrl).</summary>
Public Enum ChangeDetectionModes
    ServerManifestCheck
    Explicit
    Both
End Enum

''' <summary>
''' Keeps the application up to date. The launcher beside the application's folder reads its
''' configuration (AppStartConfigPath, e.g. "..\TorneRa.config": &lt;...&gt;&lt;AppFolderName&gt;folder&lt;/AppFolderName&gt;&lt;/...&gt;)
''' to know the folder of the version to run. UpdateUrl is the address of the server's manifest:
''' &lt;Actualizacion&gt;&lt;Version&gt;1.0.0.2&lt;/Version&gt;&lt;Fichero&gt;name&lt;/Fichero&gt;...&lt;/Actualizacion&gt;, whose
''' files lie in the folder named after the version beside the manifest. A version other than the
''' configured folder is an update; downloading it fills that folder beside the launcher and points
''' the launcher's configuration at it.
''' </summary>
Public Class AppUpdater
    Inherits Component
    Implements ISupportInitialize

    Private Const ETIQUETA_CARPETA As String = "AppFolderName"
    Private Const MANIFIESTO_VERSION As String = "Version"
    Private Const MANIFIESTO_FICHERO As String = "Fichero"

    Private m_sAppStartConfigPath As String = ""
    Private m_sUpdateUrl As String = ""
    Private m_iChangeDetectionMode As ChangeDetectionModes = ChangeDetectionModes.ServerManifestCheck
    Private m_bAutoFileLoad As Boolean
    Private m_bShowDefaultUI As Boolean
    Private ReadOnly m_oPoller As UpdatePoller
    Private ReadOnly m_oDownloader As UpdateDownloader

    Public Sub New()
        m_oPoller = New UpdatePoller(Me)
        m_oDownloader = New UpdateDownloader(Me)
    End Sub

    Public Sub New(ByVal oContainer As IContainer)
        Me.New()
        oContainer.Add(Me)
    End Sub

#Region "Propiedades"
    ''' <summary>The launcher's configuration, relative to the application's folder.</summary>
    Public Property AppStartConfigPath() As String
        Get
            Return m_sAppStartConfigPath
        End Get
        Set(ByVal Value As String)
            m_sAppStartConfigPath = Value
        End Set
    End Property

    ''' <summary>Address (http, file or path) of the server's manifest.</summary>
    Public Property UpdateUrl() As String
        Get
            Return m_sUpdateUrl
        End Get
        Set(ByVal Value As String)
            m_sUpdateUrl = Value
        End Set
    End Property

    Public Property ChangeDetectionMode() As ChangeDetectionModes
        Get
            Return m_iChangeDetectionMode
        End Get
        Set(ByVal Value As ChangeDetectionModes)
            m_iChangeDetectionMode = Value
        End Set
    End Property

    Public Property AutoFileLoad() As Boolean
        Get
            Return m_bAutoFileLoad
        End Get
        Set(ByVal Value As Boolean)
            m_bAutoFileLoad = Value
        End Set
    End Property

    ''' <summary>When True, an update found by the automatic polling asks the user before restarting.</summary>
    Public Property ShowDefaultUI() As Boolean
        Get
            Return m_bShowDefaultUI
        End Get
        Set(ByVal Value As Boolean)
            m_bShowDefaultUI = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Poller() As UpdatePoller
        Get
            Return m_oPoller
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Downloader() As UpdateDownloader
        Get
            Return m_oDownloader
        End Get
    End Property
#End Region

    ''' <summary>Starts the polling when Poller.AutoStart.</summary>
    Public Sub Initialize()
        If m_oPoller.AutoStart Then m_oPoller.Start()
    End Sub

    ''' <summary>Starts the launcher (the .exe named like its configuration) and closes this application.</summary>
    Public Sub RestartApp()
        Dim sLanzador As String = Path.ChangeExtension(RutaConfiguracionLanzador(), ".exe")
        Dim oInfo As New ProcessStartInfo(sLanzador)
        oInfo.WorkingDirectory = Path.GetDirectoryName(sLanzador)
        Process.Start(oInfo)
        Application.Exit()
    End Sub

    Private Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Private Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

#Region "Versiones"
    Friend Function RutaConfiguracionLanzador() As String
        Return Path.GetFullPath(Path.Combine(Application.StartupPath, m_sAppStartConfigPath.Replace("\"c, Path.DirectorySeparatorChar)))
    End Function

    ''' <summary>The version folder the launcher runs now ("" when its configuration is missing).</summary>
    Friend Function VersionActual() As String
        Dim sRuta As String = RutaConfiguracionLanzador()
        If Not File.Exists(sRuta) Then Return ""
        Dim oConfig As New XmlDocument()
        oConfig.Load(sRuta)
        Dim oNodo As XmlNode = oConfig.SelectSingleNode("//" & ETIQUETA_CARPETA)
        If oNodo Is Nothing Then Return ""
        Return oNodo.InnerText.Trim()
    End Function

    Friend Sub CambiaVersionActual(ByVal sVersion As String)
        Dim sRuta As String = RutaConfiguracionLanzador()
        Dim oConfig As New XmlDocument()
        If File.Exists(sRuta) Then
            oConfig.Load(sRuta)
        Else
            oConfig.LoadXml("<configuration/>")
        End If
        Dim oNodo As XmlNode = oConfig.SelectSingleNode("//" & ETIQUETA_CARPETA)
        If oNodo Is Nothing Then oNodo = oConfig.DocumentElement.AppendChild(oConfig.CreateElement(ETIQUETA_CARPETA))
        oNodo.InnerText = sVersion
        oConfig.Save(sRuta)
    End Sub

    ''' <summary>The server's manifest.</summary>
    Friend Function Manifiesto() As XmlDocument
        Dim oManifiesto As New XmlDocument()
        Using oCliente As New WebClient()
            oManifiesto.LoadXml(Text.Encoding.UTF8.GetString(oCliente.DownloadData(m_sUpdateUrl)))
        End Using
        Return oManifiesto
    End Function

    Friend Shared Function VersionDelManifiesto(ByVal oManifiesto As XmlDocument) As String
        Return oManifiesto.SelectSingleNode("//" & MANIFIESTO_VERSION).InnerText.Trim()
    End Function

    Friend Shared Function FicherosDelManifiesto(ByVal oManifiesto As XmlDocument) As List(Of String)
        Dim oFicheros As New List(Of String)
        For Each oNodo As XmlNode In oManifiesto.SelectNodes("//" & MANIFIESTO_FICHERO)
            oFicheros.Add(oNodo.InnerText.Trim())
        Next
        Return oFicheros
    End Function

    ''' <summary>Address of a file of the version: in the folder named after it, beside the manifest.</summary>
    Friend Function DireccionFichero(ByVal sVersion As String, ByVal sFichero As String) As Uri
        Dim oBase As New Uri(New Uri(m_sUpdateUrl, UriKind.RelativeOrAbsolute).AbsoluteUri)
        Return New Uri(oBase, sVersion & "/" & sFichero.Replace("\"c, "/"c))
    End Function
#End Region

End Class

''' <summary>Looks for updates, when asked (CheckForUpdate) or every PollInterval seconds once started.</summary>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class UpdatePoller

    Private ReadOnly m_oUpdater As AppUpdater
    Private m_bAutoStart As Boolean
    Private m_bDownloadOnDetection As Boolean
    Private m_iInitialPollInterval As Integer
    Private m_iPollInterval As Integer = 30
    Private m_oTimer As Threading.Timer

    Friend Sub New(ByVal oUpdater As AppUpdater)
        m_oUpdater = oUpdater
    End Sub

    Public Property AutoStart() As Boolean
        Get
            Return m_bAutoStart
        End Get
        Set(ByVal Value As Boolean)
            m_bAutoStart = Value
        End Set
    End Property

    ''' <summary>When True, an update found by the polling is downloaded at once.</summary>
    Public Property DownloadOnDetection() As Boolean
        Get
            Return m_bDownloadOnDetection
        End Get
        Set(ByVal Value As Boolean)
            m_bDownloadOnDetection = Value
        End Set
    End Property

    ''' <summary>Seconds before the first automatic check.</summary>
    Public Property InitialPollInterval() As Integer
        Get
            Return m_iInitialPollInterval
        End Get
        Set(ByVal Value As Integer)
            m_iInitialPollInterval = Value
        End Set
    End Property

    ''' <summary>Seconds between automatic checks.</summary>
    Public Property PollInterval() As Integer
        Get
            Return m_iPollInterval
        End Get
        Set(ByVal Value As Integer)
            m_iPollInterval = Value
        End Set
    End Property

    ''' <summary>True when the server offers a version other than the one the launcher runs.</summary>
    Public Function CheckForUpdate() As Boolean
        Dim sVersion As String = AppUpdater.VersionDelManifiesto(m_oUpdater.Manifiesto())
        Return sVersion <> "" AndAlso Not String.Equals(sVersion, m_oUpdater.VersionActual(), StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Sub Start()
        m_oTimer = New Threading.Timer(AddressOf Comprueba, Nothing, m_iInitialPollInterval * 1000, m_iPollInterval * 1000)
    End Sub

    Private Sub Comprueba(ByVal oEstado As Object)
        Try
            If Not CheckForUpdate() OrElse Not m_bDownloadOnDetection Then Exit Sub
            m_oTimer.Dispose()
            If m_oUpdater.Downloader.startDownload() Then
                If Not m_oUpdater.ShowDefaultUI OrElse _
                   MessageBox.Show("Hay una nueva versión. ¿Reiniciar la aplicación?", "", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    m_oUpdater.RestartApp()
                End If
            End If
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
    End Sub

End Class

''' <summary>Downloads the version offered by the server and makes the launcher run it.</summary>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class UpdateDownloader

    Private ReadOnly m_oUpdater As AppUpdater
    Private m_iDownloadRetryAttempts As Integer = 1
    Private m_iSecondsBetweenDownloadRetry As Integer
    Private m_iUpdateRetryAttempts As Integer = 1

    Friend Sub New(ByVal oUpdater As AppUpdater)
        m_oUpdater = oUpdater
    End Sub

    ''' <summary>Attempts at downloading each file.</summary>
    Public Property DownloadRetryAttempts() As Integer
        Get
            Return m_iDownloadRetryAttempts
        End Get
        Set(ByVal Value As Integer)
            m_iDownloadRetryAttempts = Value
        End Set
    End Property

    Public Property SecondsBetweenDownloadRetry() As Integer
        Get
            Return m_iSecondsBetweenDownloadRetry
        End Get
        Set(ByVal Value As Integer)
            m_iSecondsBetweenDownloadRetry = Value
        End Set
    End Property

    ''' <summary>Attempts at pointing the launcher's configuration at the new version.</summary>
    Public Property UpdateRetryAttempts() As Integer
        Get
            Return m_iUpdateRetryAttempts
        End Get
        Set(ByVal Value As Integer)
            m_iUpdateRetryAttempts = Value
        End Set
    End Property

    ''' <summary>
    ''' Downloads every file of the offered version into its folder beside the launcher, then points the
    ''' launcher's configuration at it. False when there is nothing new; the last error is raised when
    ''' the attempts run out.
    ''' </summary>
    Public Function startDownload() As Boolean
        Dim oManifiesto As Xml.XmlDocument = m_oUpdater.Manifiesto()
        Dim sVersion As String = AppUpdater.VersionDelManifiesto(oManifiesto)
        If sVersion = "" OrElse String.Equals(sVersion, m_oUpdater.VersionActual(), StringComparison.OrdinalIgnoreCase) Then Return False
        Dim sCarpeta As String = Path.Combine(Path.GetDirectoryName(m_oUpdater.RutaConfiguracionLanzador()), sVersion)
        For Each sFichero As String In AppUpdater.FicherosDelManifiesto(oManifiesto)
            Dim sDestino As String = Path.Combine(sCarpeta, sFichero.Replace("\"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(sDestino))
            Intenta(m_iDownloadRetryAttempts, Sub()
                                                  Using oCliente As New WebClient()
                                                      oCliente.DownloadFile(m_oUpdater.DireccionFichero(sVersion, sFichero), sDestino)
                                                  End Using
                                              End Sub)
        Next
        Intenta(m_iUpdateRetryAttempts, Sub() m_oUpdater.CambiaVersionActual(sVersion))
        Return True
    End Function

    Private Sub Intenta(ByVal iIntentos As Integer, ByVal oAccion As Action)
        For i As Integer = 1 To Math.Max(1, iIntentos)
            Try
                oAccion()
                Exit Sub
            Catch ex As Exception When i < iIntentos
                Threading.Thread.Sleep(m_iSecondsBetweenDownloadRetry * 1000)
            End Try
        Next
    End Sub

End Class
