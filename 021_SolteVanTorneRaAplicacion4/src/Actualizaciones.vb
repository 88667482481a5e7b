' Brings the local database up to the version shipped in a versions XML file and runs the matching
' upgrade steps. The constructor loads that XML into m_dSetVersiones. ComprobarVersiones compares
' its version number with the one in the installed-version file, checks the downloaded files with
' ComprobarFicherosDescargados, then calls each step method by name from the TorneRa_Versiones
' table before rewriting the installed version. Step methods such as Actualizacion_1 run schema
' and data changes on the DBCentral database. Most methods log unexpected exceptions remotely and
' rethrow them as LogSavedException, which callers catch and show as an error message.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Generic.UtilityForms
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms


Partial Public Class Actualizaciones

    ''' <summary>
    ''' These two fields hold appSettings keys, not paths; their values are the paths of the
    ''' shipped-versions XML and the installed-version XML.
    ''' </summary>
    Private CONGIG_XML_VERSIONES As String = "ConfigXmlVersiones"
    Private CONGIG_XML_VERSION_ACTUAL As String = "ConfigXmlVersionActual"

    ''' <summary>
    ''' Besides labelling errors, this is passed as the class name to RunMethodFromAssembly, so it
    ''' must match the name of this class.
    ''' </summary>
    Private Const NOMBRE_CLASE As String = "Actualizaciones"
    Private Const VERSION_INICIAL As String = "1"

    ''' <summary>
    ''' Path of the XML whose TorneRa_VersionActual row 0 holds the installed Numero; when the file
    ''' is absent the installed version counts as "0".
    ''' </summary>
    Private m_sFileConfigVersionActual As String
    Private m_sFileConfigVersiones As String
    ''' <summary>
    ''' Stays Nothing when the versions file is missing, and ComprobarVersiones then returns -1
    ''' without running any step.
    ''' </summary>
    Private m_dSetVersiones As DataSet
    Private Const CLAVE_IMAGEN_SPLASH As String = "imgSplashTorneRa"

    'Constructor

    Public Sub New()
        MyBase.New()
        ' A missing key gives Nothing, and File.Exists(Nothing) returns False, so m_dSetVersiones
        ' is simply left unset.
        m_sFileConfigVersionActual = System.Configuration.ConfigurationSettings.AppSettings.Get(CONGIG_XML_VERSION_ACTUAL)
        m_sFileConfigVersiones = System.Configuration.ConfigurationSettings.AppSettings.Get(CONGIG_XML_VERSIONES)
        If File.Exists(m_sFileConfigVersiones) Then
            m_dSetVersiones = XmlUtils.GetDataSetFromXmlString(IOUtils.sStringFromFile(m_sFileConfigVersiones))
        End If

    End Sub
    ''' <summary>
    ''' Reads neither setting nor the versions file, so both paths and m_dSetVersiones stay Nothing;
    ''' ComprobarVersiones on such an instance takes the -1 branch, while the step methods do not
    ''' use these fields.
    ''' </summary>
    Public Sub New(ByVal bcomprobarOperacionesActualizacion As Boolean)
        MyBase.New()

    End Sub

    '----------
    'Operaciones
    '----------
    Public Function ComprobarVersiones(ByRef frmSplash As FormSplash, Optional bMostrarPfd As Boolean = True) As String
        ' Returns "-1" on any failure, "0" when the installed version already matches, or the new
        ' version's Nombre after an upgrade. The splash passed ByRef is always closed, disposed
        ' and set to Nothing in Finally, so the caller's variable is cleared.
        Const NOMBRE_METODO As String = NOMBRE_CLASE & " .ComprobarVersion."

        Dim sEstadoActualizacionTorneRa As String
        Try
            Dim sVersion As String
            Dim sVersionNueva As String
            Dim dSetLocal As DataSet
            Dim sNombreNuevaVersion As String
            sVersion = ""
            sVersionNueva = ""

            If m_dSetVersiones IsNot Nothing Then
                ' The Version1.35.txt marker in the startup folder is created once. Until it
                ' exists, older markers are removed and the installed-version file is deleted, so
                ' sVersion becomes "0" and every step from row 1 runs again. File.Delete does not
                ' throw for a file that is not there.
                If Not File.Exists(Application.StartupPath & "\Version1.35.txt") Then
                    File.Delete(Application.StartupPath & "\Version1.10.txt")
                    File.Delete(Application.StartupPath & "\Version1.101.txt")
                    File.Delete(Application.StartupPath & "\Version1.102.txt")
                    File.Delete(Application.StartupPath & "\Version1.11.txt")
                    File.Delete(Application.StartupPath & "\Version1.12.txt")
                    File.Delete(Application.StartupPath & "\Version1.13.txt")
                    File.Delete(Application.StartupPath & "\Version1.14.txt")
                    File.Delete(Application.StartupPath & "\Version1.15.txt")
                    File.Delete(Application.StartupPath & "\Version1.16.txt")
                    File.Delete(Application.StartupPath & "\Version1.17.txt")
                    File.Delete(Application.StartupPath & "\Version1.18.txt")
                    File.Delete(Application.StartupPath & "\Version1.19.txt")
                    File.Delete(Application.StartupPath & "\Version1.20.txt")
                    File.Delete(Application.StartupPath & "\Version1.21.txt")
                    File.Delete(Application.StartupPath & "\Version1.22.txt")
                    File.Delete(Application.StartupPath & "\Version1.23.txt")
                    File.Delete(Application.StartupPath & "\Version1.24.txt")
                    File.Delete(Application.StartupPath & "\Version1.25.txt")

                    File.Create(Application.StartupPath & "\Version1.35.txt").Close()


                    File.Delete(m_sFileConfigVersionActual)

                End If

                ' A splash is created only when the caller passes none; either way it is closed in
                ' Finally.
                If frmSplash Is Nothing Then
                    frmSplash = New FormSplash
                    frmSplash.BackgroundImage = ResourcesPool.GetBitmap(CLAVE_IMAGEN_SPLASH)
                    frmSplash.Size = frmSplash.BackgroundImage.Size
                    frmSplash.Show()

                End If
                frmSplash.Cursor = Cursors.WaitCursor

                frmSplash.StatusText = ResourcesPool.GetString("TextTorneRaComprobandoEstructura")
                frmSplash.Refresh()

                If File.Exists(m_sFileConfigVersionActual) Then
                    dSetLocal = XmlUtils.GetDataSetFromXmlString(IOUtils.sStringFromFile(m_sFileConfigVersionActual))
                    ' Only row 0 of TorneRa_VersionActual is read.
                    sVersion = dSetLocal.Tables("TorneRa_VersionActual").Rows(0)("Numero")

                Else

                    sVersion = "0"

                End If

                sVersionNueva = m_dSetVersiones.Tables("TorneRa_VersionActual").Rows(0)("Numero")
                sNombreNuevaVersion = m_dSetVersiones.Tables("TorneRa_VersionActual").Rows(0)("Nombre")
                ' When this returns 1, the installed number is ignored and every step from row 1
                ' runs. ActualizaConfiguracionTorneRaRecienInstalado is called only after a
                ' successful upgrade.
                If DameConfiguracionTorneRaRecienInstalado() = 1 Then
                    sVersion = "0"
                End If
                ' This is a string comparison, so any difference counts, including an installed
                ' number higher than the shipped one. With installed "6" and shipped "5", the loop
                ' goes from 7 To 5, runs nothing, and the version file is still rewritten to 5.
                If sVersion <> sVersionNueva Then


                    ' If any listed file is missing or older than its Fecha, no step runs, the
                    ' method returns "-1", and the installed version is left unchanged.
                    If ComprobarFicherosDescargados() Then

                        frmSplash.StatusText = ResourcesPool.GetString("TextTorneRaComprobandoEstructura")
                        frmSplash.Show()
                        frmSplash.BringToFront()

                        Dim invocador As New DynamicInvoker
                        Dim asmCallingAssembly As New CallingAssembly
                        Dim sNombreMetodo As String


                        ' Option Strict Off turns the version strings into numbers here, so
                        ' each Numero must be a whole number. Rows(i) is read by position, so
                        ' row i of TorneRa_Versiones must describe version i, and row 0 is
                        ' never run. For example, installed "3" and shipped "5" run rows 4 and
                        ' 5 in that order.
                        For i As Integer = sVersion + 1 To sVersionNueva
                            ' DoEvents lets the splash repaint between steps.
                            Application.DoEvents()
                            sNombreMetodo = m_dSetVersiones.Tables("TorneRa_Versiones").Rows(i)("Metodo_Actualizacion")

                            frmSplash.StatusText = ResourcesPool.GetString("TextTorneRaComprobandoEstructura") & " " & m_dSetVersiones.Tables("TorneRa_Versiones").Rows(i)("version")
                            ' The path is built as Directory\Name.exe of the calling assembly,
                            ' with class Actualizaciones and the method named in
                            ' Metodo_Actualizacion. Each row must therefore name a method of this
                            ' class, such as Actualizacion_1.
                            invocador.RunMethodFromAssembly(asmCallingAssembly.Directory & "\" & asmCallingAssembly.Name & ".exe", asmCallingAssembly.Name, _
                            NOMBRE_CLASE, sNombreMetodo)
                        Next
                        ' The installed version is rewritten only after the whole loop. If a step
                        ' throws out of the loop, the outer Catch skips this line, so the next
                        ' start repeats the same range.
                        ModificaXmlVersionActual(sVersionNueva, sNombreNuevaVersion)
                        sVersion = sVersionNueva
                        sEstadoActualizacionTorneRa = sNombreNuevaVersion
                        If bMostrarPfd Then
                            ' The release-notes PDF is looked up by the version name relative to
                            ' the current directory, and the user is asked before it opens.
                            If File.Exists(sNombreNuevaVersion & ".pdf") Then
                                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextPreguntarVerNotasNuevaVersion"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                    IOUtils.StartFile(sNombreNuevaVersion & ".pdf")
                                End If
                            End If
                        End If


                        dSetLocal = New DataSet

                        Dim oEntidadEntrar As New ComponentesDeServidor.Entidad
                        ' Any authorised entity with a negative id_entidad brings up the
                        ' not-yet-synchronised message.
                        If oEntidadEntrar.dSetGetEntidadesArqAutorizadas.Tables(0).Select("id_entidad<0").GetLength(0) > 0 Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextVersionAunNoSeHaSincronizado"))
                        End If
                        ActualizaConfiguracionTorneRaRecienInstalado()
                    Else
                        ' Under Option Strict Off the Integer -1 is stored as the string "-1".
                        sEstadoActualizacionTorneRa = -1
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageComprobandoVersionTorneRaFicherosDescargados"))

                    End If

                    ' Runs after every upgrade attempt, whether or not it succeeded, but not when
                    ' the versions already match.
                    Util_EnviarRecibir.CompruebaVersionActualizacion(False)
                Else
                    ' Even when the version matches, missing schema pieces are detected and their
                    ' steps rerun in this fixed order: 15 before 16, and the column insert before
                    ' 19.
                    frmSplash.StatusText = ResourcesPool.GetString("TextTorneRaComprobandoEstructura")
                    frmSplash.Refresh()
                    frmSplash.BringToFront()
                    sEstadoActualizacionTorneRa = 0
                    If Not CompruebaExisteCampoSinBasicoVisadoEnBaremacion() Then
                        Actualizacion_14()
                    End If
                    If Not CompruebaExisteTablaDocumentosModificaciones() Then
                        Actualizacion_15()
                        Actualizacion_16()
                    End If
                    If Not CompruebaExisteTablaReformasParcialesInstalaciones() Then
                        Actualizacion_17()
                    End If
                    If Not CompruebaExisteTablaTpRamas() Then
                        InsertaColumnaEnvioAdministracionEnDocumento()
                        Actualizacion_19()
                    End If

                    ' Runs on every start where no upgrade was needed.
                    MigrarFuncionesDeColegiadosArquitectosEnDocumentosPendientes()


                End If

            Else
                sEstadoActualizacionTorneRa = -1
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorComprobandoVersionTorneRa"))

            End If

        Catch oEx As LogSavedException
            ' A LogSavedException was already logged by the callee, so only the message is shown
            ' here.
            sEstadoActualizacionTorneRa = -1
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorComprobandoVersionTorneRa"))

        Catch oEx As Exception
            sEstadoActualizacionTorneRa = -1
            ' Any other exception is logged and rethrown, so the caller gets no return value; the
            ' Finally block still closes the splash.
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException

        Finally
            If Not frmSplash Is Nothing Then
                frmSplash.Cursor = System.Windows.Forms.Cursors.Default

                frmSplash.Close()
                frmSplash.Dispose()
                frmSplash = Nothing
            End If

        End Try

        Return sEstadoActualizacionTorneRa

    End Function

    ''' <summary>
    ''' Returns True only if every row of TorneRa_Versiones_Ficheros passes; an empty table gives
    ''' True. The loop does not stop at the first failure, so every stale or missing file is logged.
    ''' Names are resolved against the current working directory, not the startup path.
    ''' </summary>
    Private Function ComprobarFicherosDescargados() As Boolean
        Const NOMBRE_METODO As String = NOMBRE_CLASE & "."
        Dim blnResultado As Boolean
        Try
            blnResultado = True
            Dim sNombreFichero As String
            For intIndice As Integer = 0 To m_dSetVersiones.Tables("TorneRa_Versiones_Ficheros").Rows.Count - 1
                sNombreFichero = System.IO.Directory.GetCurrentDirectory & "\" & m_dSetVersiones.Tables("TorneRa_Versiones_Ficheros").Rows(intIndice).Item("Nombre")
                ' A file passes when it exists and its last write time is on or after the row's
                ' Fecha; the comparison relies on late binding to convert Fecha. The empty Then
                ' branch leaves the passing case with nothing to do.
                If File.Exists(sNombreFichero) AndAlso System.IO.File.GetLastWriteTime(sNombreFichero) >= m_dSetVersiones.Tables("TorneRa_Versiones_Ficheros").Rows(intIndice).Item("Fecha") Then
                Else
                    blnResultado = False
                    LogClient.SaveErrorInRemoteLogFile("Fecha modificación del fichero anterior a la actualización " & sNombreFichero)
                End If
            Next

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorComprobandoVersionTorneRa"))

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException

        End Try

        Return blnResultado

    End Function


    ''' <summary>
    ''' Runs its sub-steps in this order. A LogSavedException from any of them stops the rest and
    ''' shows an error but is not rethrown, so the loop in ComprobarVersiones carries on.
    ''' </summary>
    Public Sub Actualizacion_1()
        Const NOMBRE_METODO As String = NOMBRE_CLASE & " .ComprobarVersion."

        Try
            CrearActualizacionesDocumentos()
            CorregirSecuenciaConceptosEconomicos()
            InsertarEntidadDelegacionSantiago()
            RedefinirColumnaNumTituloEnArqTitulos()
            CreaPreferenciasIntroduccionDatosTecnicosEconomicos()
            InsertarBuzonTortafenTiposDocumentacionGruposDocumentales()
            CopiarTxtDllsADirectorioAplicacion()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Copies two appSettings values into attributes of the same name through
    ''' ActualizaValorDeAtributo; a missing key passes Nothing.
    ''' </summary>
    Private Sub CreaPreferenciasIntroduccionDatosTecnicosEconomicos()
        Dim sValor As String

        Try
            sValor = System.Configuration.ConfigurationSettings.AppSettings("IntroduccionDatosTecnicosNuevoDocumento")
            ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento", sValor)
            sValor = System.Configuration.ConfigurationSettings.AppSettings("IntroduccionDatosEconomicosNuevoDocumento")
            ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento", sValor)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Creates Actualizaciones_documentos, links it to Documentos, then inserts one row per
    ''' document returned by DameTodosDocumentosConEnvioCompleto. Any exception, such as the table
    ''' already existing, is swallowed and ends the method at that point.
    ''' </summary>
    Private Sub CrearActualizacionesDocumentos()
        Dim cmd As IDbCommand

        Try

            Dim sSql As String
            sSql = " Create table Actualizaciones_documentos " _
                & "(Id_Expediente Long NOT NULL" _
                & ",Id_documento Byte NOT NULL, Fecha_Ultima_Actualizacion datetime, Esperando_Importacion number NOT NULL" _
                & ",  Ultima_Modificacion_Fecha datetime " _
                & ", Ultima_Modificacion_Usuario varchar (50)  " _
                & ", PRIMARY KEY (Id_Expediente,id_Documento))"

            cmd = Database.Item("DBCentral").NewCommand
            cmd.CommandText = sSql
            Database.Item("DBCentral").ExecuteQuery(cmd)

            sSql = " ALTER TABLE Actualizaciones_documentos ADD CONSTRAINT Actualizaciones_documentos FOREIGN KEY (Id_Expediente,id_documento) REFERENCES Documentos (Id_Expediente,id_documento)"
            cmd = Database.Item("DBCentral").NewCommand
            cmd.CommandText = sSql
            Database.Item("DBCentral").ExecuteQuery(cmd)

            Dim doc As New ComponentesDeServidor.RegistroDocumental.Documento
            Dim dsetTodos As DataSet
            dsetTodos = doc.DameTodosDocumentosConEnvioCompleto("1")

            'Actualizaciones_Expedientes
            cmd = Consultas.dbCmdSelectActualizacionesExpedientes
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dsetTodos, "Actualizaciones_Expedientes")
            With dsetTodos.Tables("Actualizaciones_Expedientes")
                ' The primary key on id_expediente is what lets Rows.Find look up each document's
                ' expediente below.
                Dim adaColumns(0) As DataColumn
                adaColumns(0) = dsetTodos.Tables("Actualizaciones_Expedientes").Columns.Item("id_expediente")
                .PrimaryKey = adaColumns
            End With

            Dim OrderTemp As System.DateTime
            Dim drw As DataRow

            For Each drw In dsetTodos.Tables("Documentos").Rows
                ' If an expediente has no row, Find returns Nothing, the indexer throws, and the
                ' swallowing Catch ends the loop there.
                If IsDBNull(dsetTodos.Tables("Actualizaciones_Expedientes").Rows.Find(drw("id_expediente"))("Fecha_ultima_Actualizacion")) Then
                    ' Assigning Nothing gives DateTime.MinValue, which is what gets inserted for a
                    ' null Fecha_ultima_Actualizacion.
                    OrderTemp = Nothing
                Else
                    OrderTemp = dsetTodos.Tables("Actualizaciones_Expedientes").Rows.Find(drw("id_expediente"))("Fecha_ultima_Actualizacion")
                End If

                doc.InsertarActualizacionDocumento(Nothing, drw("id_Expediente"), drw("id_documento"), OrderTemp, False)
            Next

        Catch ex As Exception

        Finally
            If Not cmd Is Nothing Then cmd.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds ARQ_Titulos inside a transaction: copy to a temp table, drop, recreate, copy back,
    ''' drop the temp. Both SELECT * copies depend on the two tables having the same column order.
    ''' Foreign keys are removed before the rebuild and added again after the commit.
    ''' </summary>
    Private Sub RedefinirColumnaNumTituloEnArqTitulos()
        Const NOMBRE_METODO As String = NOMBRE_CLASE & " .RedefinirColumnaNumTituloEnArqTitulos."

        Dim cmd As IDbCommand
        Dim cnn As IDbConnection
        Dim trans As IDbTransaction
        Dim bDeshecha As Boolean = False
        Try
            Dim sSql As String
            trans = Database.Item("DBCentral").OpenTransaction
            cnn = trans.Connection

            ' This drop runs outside the transaction in its own Try, so a missing constraint is
            ' ignored.
            Try

                sSql = "ALTER TABLE ARQ_Titulos DROP CONSTRAINT Arq_Titulos_TIPOS_ARQ_Entidades_Academicas"
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                Database.Item("DBCentral").ExecuteQuery(cmd)

            Catch ex As Exception
                If Not cmd Is Nothing Then cmd.Dispose()
            End Try

            ' This drop is in the transaction but outside the inner Try, so if it fails the outer
            ' Catch rolls back.
            sSql = "ALTER TABLE ARQ_Titulos DROP CONSTRAINT FK_ARQ_Titulos_ARQ_Colegiados"
            cmd = Database.Item("DBCentral").NewCommand
            cmd.CommandText = sSql
            cmd.Transaction = trans
            Database.Item("DBCentral").ExecuteQuery(cmd)

            Try

                sSql = " Create table Arq_Titulos_Temp " _
                    & "(Id_Colegiado Long NOT NULL  " _
                    & ", Num_Titulo integer not null  " _
                    & ", Id_Tipo_Titulo byte not null  " _
                    & ", Id_Provincia long   " _
                    & ", Descripcion varchar (100)  not null  " _
                    & ", Id_Entidad_Academica integer not null  " _
                    & ", Fecha_Concesion datetime  , Fecha_Convalidacion datetime  , Fecha_Baja datetime   " _
                    & ", Ultima_Modificacion_Fecha datetime " _
                    & ", Ultima_Modificacion_Usuario varchar (50)  " _
                    & ", PRIMARY KEY (Id_Colegiado,Num_titulo))"
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                cmd.Transaction = trans
                Database.Item("DBCentral").ExecuteQuery(cmd)

                sSql = " INSERT INTO Arq_Titulos_Temp SELECT * from Arq_Titulos"
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                cmd.Transaction = trans
                Database.Item("DBCentral").ExecuteQuery(cmd)

                sSql = " DROP TABLE Arq_Titulos"
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                cmd.Transaction = trans
                Database.Item("DBCentral").ExecuteQuery(cmd)

                sSql = " CREATE TABLE Arq_Titulos " _
                    & "(Id_Colegiado Long NOT NULL  " _
                    & ", Num_Titulo integer not null  " _
                    & ", Id_Tipo_Titulo Byte not null  " _
                    & ", Id_Provincia long   " _
                    & ", Descripcion varchar (100)  not null  " _
                    & ", Id_Entidad_Academica integer not null  " _
                    & ", Fecha_Concesion datetime  , Fecha_Convalidacion datetime  , Fecha_Baja datetime   " _
                    & ", Ultima_Modificacion_Fecha datetime " _
                    & ", Ultima_Modificacion_Usuario varchar (50)  " _
                    & ", PRIMARY KEY (Id_Colegiado,Num_titulo))"
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                cmd.Transaction = trans
                Database.Item("DBCentral").ExecuteQuery(cmd)

                sSql = " INSERT INTO Arq_Titulos SELECT * from Arq_Titulos_Temp"
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                cmd.Transaction = trans
                Database.Item("DBCentral").ExecuteQuery(cmd)

                sSql = " DROP TABLE Arq_Titulos_Temp"
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                cmd.Transaction = trans
                Database.Item("DBCentral").ExecuteQuery(cmd)

            Catch ex As Exception
                ' bDeshecha tells the outer Catch the rollback is already done. The rethrown
                ' exception is swallowed there, so the method returns normally either way.
                If Not trans Is Nothing Then trans.Rollback()
                bDeshecha = True
                Throw

            Finally
                If Not cmd Is Nothing Then cmd.Dispose()

            End Try
            ' The constraints below run without the transaction after the commit, and their
            ' failures are ignored.
            trans.Commit()

            Try

                sSql = "ALTER TABLE ARQ_Titulos ADD CONSTRAINT ARQ_Titulos_ARQ_Colegiados FOREIGN KEY (Id_Colegiado) REFERENCES ARQ_Colegiados(id_Colegiado) "
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                Database.Item("DBCentral").ExecuteQuery(cmd)

                sSql = "ALTER TABLE ARQ_Titulos ADD CONSTRAINT ARQ_Titulos_Tipos_ARQ_Titulos FOREIGN KEY ( Id_Tipo_Titulo ) REFERENCES TIPOS_ARQ_Titulos ( Id_Tipo_Titulo)"
                cmd = Database.Item("DBCentral").NewCommand
                cmd.CommandText = sSql
                Database.Item("DBCentral").ExecuteQuery(cmd)

            Catch ex As Exception

            Finally
                If Not cmd Is Nothing Then cmd.Dispose()

            End Try

        Catch oEx As Exception
            If Not trans Is Nothing AndAlso Not bDeshecha Then trans.Rollback()
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()

            ' The transaction and its connection are closed only if the transaction was opened.
            If Not trans Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(trans)
                Database.Item("DBCentral").CloseConnection(cnn)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Deletes, one by one through Organismo.BorrarOrganismo, the organisms of types 16 and 11 that
    ''' no college or delegation references and that were last modified before the query's cutoff.
    ''' Progress is shown on a splash of its own.
    ''' </summary>
    Private Sub BorrarOrganismosAutonomosIndeseadosEnMaster()
        Const NOMBRE_METODO As String = NOMBRE_CLASE & " .BorrarOrganismosAutonomosIndeseadosEnMaster."

        Dim objSplash As FormSplash
        Dim organismo As Organismo
        Try
            Dim sSql As String
            Dim cmd As IDbCommand

            sSql = "select * FROM DATOS_ENTIDADES_organismos " _
            & "where id_Tipo_organismo in (16,11) " _
            & " and id_entidad not in (select id_Entidad_delegacion from datos_Entidades_Colegios_Delegaciones) " _
            & " and id_entidad not in  (select id_Entidad_colegio from datos_Entidades_Colegios) " _
            & " and ultima_modificacion_fecha<#12/12/2004 00:00:00#"

            cmd = Database.Item("DBCentral").NewCommand
            cmd.CommandText = sSql
            Dim dSet As New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dSet, "OrganismosAutonomos")

            organismo = New Organismo

            ' The splash is created only when there are rows; with none, the loop runs zero times,
            ' so objSplash is never touched.
            If dSet.Tables("OrganismosAutonomos").Rows.Count > 0 Then
                objSplash = New FormSplash
                objSplash.BackgroundImage = ResourcesPool.GetBitmap(CLAVE_IMAGEN_SPLASH)
                objSplash.Cursor = System.Windows.Forms.Cursors.WaitCursor
                objSplash.Size = objSplash.BackgroundImage.Size
                objSplash.StatusText = ResourcesPool.GetString("TextComprobandoRegistros")
                objSplash.Refresh()
                objSplash.Show()
                objSplash.BringToFront()
            End If

            For i As Integer = 0 To dSet.Tables("OrganismosAutonomos").Rows.Count - 1
                ' Percentage is (i+1)/Count*100 rounded by CInt; with 3 rows it shows 33, 67, then
                ' 100.
                objSplash.StatusText = ResourcesPool.GetString("TextComprobandoRegistros") & " " & (CInt((i + 1) / dSet.Tables("OrganismosAutonomos").Rows.Count * 100)) & "%"
                objSplash.Refresh()
                organismo.BorrarOrganismo(dSet.Tables("OrganismosAutonomos").Rows(i).Item("id_entidad"))
            Next

        Catch oEx As LogSavedException

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException

        Finally
            organismo = Nothing

            ' The splash is closed and disposed whether the deletes succeed or throw.
            If Not objSplash Is Nothing Then
                objSplash.Cursor = System.Windows.Forms.Cursors.Default
                objSplash.Close()
                objSplash.Dispose()
                objSplash = Nothing
            End If

        End Try

    End Sub


End Class
