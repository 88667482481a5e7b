' The background jobs of the college's server host, which the host's stand-in runs while it serves, as the server host
' does: Generic.WorkFlow's engine (WorkFlowEngine, on DBCentral) and 038's AdminWorflowEngine (the workflow), 035's
' ColaAvisos (the queue of notices, mailed through ServidorCorreo) and AvisosRecordatorioEngine (the reminders that
' fall due), 035's SincroMailChimp (the members to the MailChimp list). Each is ended through its own stop when the
' host stops (SIGTERM or SIGINT). Their settings are in the host's configuration (TorneRaWebStandIn.exe.config); its
' DBCentral is |DataDirectory|\Servidor.mdf, in the folder of the server database the host is given. The mail server and
' MailChimp can't be had: the host starts their stand-ins (stubs/SmtpStandIn, stubs/MailChimpStandIn) at the
' addresses of ServidorCorreo and MailChimpApiUrl; the mails they take are written to Correo\ and the lists to
' MailChimp.json, beside the server database. The land registry's cadastre service, which TorneRa calls (013's
' WS_Catastro) at the address of its client endpoint, can't be had either: the host starts its stand-in
' (stubs/CatastroStandIn) at UrlCatastro, with the properties of its data file (Inmuebles.xml, beside the host).
Imports System.Configuration
Imports Mono.Unix
Imports Mono.Unix.Native
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Workflow

Public Module Hilos

    Private m_oCorreo As SmtpStandIn.SmtpServer
    Private m_oMailChimp As MailChimpStandIn.ServidorMailChimp
    Private m_oCatastro As CatastroStandIn.ServidorCatastro

    ''' <summary>Starts the stand-ins of the mail server, MailChimp and the cadastre, then the jobs, on the server database given.</summary>
    Public Sub Arrancar(ByVal sBaseServidor As String)
        Dim sCarpeta As String = Path.GetDirectoryName(Path.GetFullPath(sBaseServidor))

        Dim sServidorCorreo As String = ConfigurationManager.AppSettings("ServidorCorreo")
        m_oCorreo = New SmtpStandIn.SmtpServer(CInt(sServidorCorreo.Substring(sServidorCorreo.IndexOf(":"c) + 1)))
        m_oCorreo.Carpeta = Path.Combine(sCarpeta, "Correo")
        m_oMailChimp = New MailChimpStandIn.ServidorMailChimp(ConfigurationManager.AppSettings("MailChimpApiUrl"), Path.Combine(sCarpeta, "MailChimp.json"))
        m_oCatastro = New CatastroStandIn.ServidorCatastro(ConfigurationManager.AppSettings("UrlCatastro"))
        m_oCatastro.Cargar(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Inmuebles.xml"))

        ' The installation's folder where SincroMailChimp leaves the log it mails.
        Directory.CreateDirectory(Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath"))

        Generic.WorkFlow.WorkFlowEngine.dbProvider = "DBCentral"
        Generic.WorkFlow.WorkFlowEngine.RunThread()
        AdminWorflowEngine.ArrancaHiloAdminWorflowEngine()
        ColaAvisos.ArrancaHiloProcesadorDeCola()
        AvisosRecordatorioEngine.ArrancaHiloAvisosRecordatorios()
        SincroMailChimp.ArrancaHilo()
        Console.WriteLine("Hilos del servidor arrancados (workflow, cola de avisos, recordatorios, MailChimp)")

        Dim oHilo As New Threading.Thread(AddressOf EsperarFin)
        oHilo.IsBackground = True
        oHilo.Start()
    End Sub

    ''' <summary>Ends each job through its own stop, and the stand-ins.</summary>
    Public Sub Parar()
        ColaAvisos.FinalizaHilo()
        AvisosRecordatorioEngine.ProcesarAvisosRecordatorios = False
        SincroMailChimp.FinalizaHilo()
        AdminWorflowEngine.FinalizaHilo()
        Generic.WorkFlow.WorkFlowEngine.EndThread()
        m_oCatastro.Dispose()
        m_oMailChimp.Dispose()
        m_oCorreo.Dispose()
        Console.WriteLine("Hilos del servidor finalizados")
    End Sub

    ''' <summary>The host stops on SIGTERM (start.sh's end) or SIGINT: the jobs are ended before it exits.</summary>
    Private Sub EsperarFin()
        Dim oSenales() As UnixSignal = {New UnixSignal(Signum.SIGTERM), New UnixSignal(Signum.SIGINT)}
        UnixSignal.WaitAny(oSenales)
        Parar()
        Environment.Exit(0)
    End Sub

End Module
