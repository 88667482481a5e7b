' Applies the database schema and data upgrades for versions 8 to 10 against the DBCentral
' database, along with client-machine setup such as runtime installers and desktop shortcuts. Each
' public Actualizacion_N runs its private steps in a fixed order inside one Try. A
' LogSavedException that escapes a step shows a translated error message, and any other exception
' is logged remotely and rethrown as a LogSavedException. The schema steps swallow their own
' errors, so rerunning them against an already upgraded database is harmless. The data steps
' instead log, wrap and rethrow.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class Actualizaciones

#Region " Versión 8 "

    ''' <summary>
    ''' For each ID in a fixed list, removes the person's addresses, phones and mails when no
    ''' document names them as encargante. It also removes the person row and all their colegiado
    ''' records when the colegiado is not authorized. IDs with no row in datos_entidades_personas
    ''' are skipped.
    ''' </summary>
    Private Sub BorrarDatosVisadores()
        Dim dtVisadores As New DataTable 'estos son arquitectos
        Dim drVisador As DataRow
        Dim dsIDsDomEntidad As DataSet
        Dim IdColegiado As Integer
        Dim entArquitecto As New Arquitecto
        Dim ent As Entidad

        Try
            ent = New Entidad
            dtVisadores = New DataTable("Visadores")

            ' The list holds 53374 twice. On the second pass the count check below finds no person
            ' row if the first pass deleted it, so that ID is skipped; otherwise the same checks
            ' simply repeat.
            dtVisadores.Columns.Add("Id_Visador", Type.GetType("System.Int32"))
            dtVisadores.Rows.Add(53351)
            dtVisadores.Rows.Add(52460)
            dtVisadores.Rows.Add(53374)
            dtVisadores.Rows.Add(52565)
            dtVisadores.Rows.Add(53756)
            dtVisadores.Rows.Add(53374)
            dtVisadores.Rows.Add(54532)
            dtVisadores.Rows.Add(52613)
            dtVisadores.Rows.Add(52958)
            dtVisadores.Rows.Add(53957)
            dtVisadores.Rows.Add(52942)
            dtVisadores.Rows.Add(52035)
            dtVisadores.Rows.Add(54122)
            dtVisadores.Rows.Add(54482)
            dtVisadores.Rows.Add(52343)
            dtVisadores.Rows.Add(54555)
            dtVisadores.Rows.Add(54194)

            For Each drVisador In dtVisadores.Rows
                ' Only IDs that still have a person row are processed, so rerunning this step
                ' passes over IDs it already deleted.
                If Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("select  count(id_entidad) from datos_entidades_personas where id_entidad= " & drVisador("id_visador") & "")) > 0 Then
                    ' This inner Try swallows any failure for a single ID so the loop moves on to
                    ' the next one. The outer handlers only see errors raised outside the loop
                    ' body.
                    Try
                        ' Contact data is kept for anyone a document still references as
                        ' encargante. The authorization check below runs either way.
                        If Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("select  count(id_encargante) from documentos_encargantes where id_encargante= " & drVisador("id_visador") & "")) = 0 Then
                            dsIDsDomEntidad = New DataSet
                            ' DameIdsDomiciliosTelefonosMails gathers the IDs that
                            ' BorrarDomsTelsMails then deletes, replacing the empty DataSet
                            ' created on the line before.
                            dsIDsDomEntidad = ent.DameIdsDomiciliosTelefonosMails(drVisador("id_visador"))
                            ent.BorrarDomsTelsMails(dsIDsDomEntidad, Nothing)
                        End If
                        ' The colegiado ID is looked up by entity, because both the authorization
                        ' check and BorrarColegiado work on arq tables keyed by id_colegiado.
                        IdColegiado = CInt(Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("select id_colegiado from arq_colegiados where id_entidad=" & drVisador("id_visador").ToString)))
                        If Not entArquitecto.EsColegiadoAutorizado(IdColegiado) Then
                            ' The person row is deleted first, and the colegiado data after it.
                            Dim cmdDelete As IDbCommand = Database.Item("DBCentral").NewCommand(" delete from datos_entidades_personas where id_entidad=" & drVisador("id_visador").ToString)
                            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
                            BorrarColegiado(IdColegiado)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next

        Catch exSaved As LogSavedException
            ' A LogSavedException has already been logged, so it is passed on unchanged. Any other
            ' exception is logged once and then wrapped.
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException(ex.Message)
        Finally
            dtVisadores = Nothing
            ent = Nothing
            dsIDsDomEntidad = Nothing
            entArquitecto = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every row tied to one colegiado from fourteen arq tables, ending with the
    ''' arq_COLEGIADOS row itself. No transaction appears here, so if one delete fails, the earlier
    ''' ones stay done and the error is logged and rethrown as a LogSavedException.
    ''' </summary>
    Private Sub BorrarColegiado(ByVal iIdCol As Integer)
        Try
            Dim cmdDelete As IDbCommand = Database.Item("DBCentral").NewCommand("delete from arq_estatus_colegial where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand("delete from arq_estatus_laboral where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand("delete from arq_atributos where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand("delete from arq_estatus_habilitado where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand("delete from arq_obrashabilitados where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand("delete from arq_estatus_pagos where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand(" delete from arq_titulos where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand(" delete from arq_internet where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand(" delete from arq_cargos where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand(" delete from arq_incompatibilidades where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand(" delete from arq_especialista where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand(" delete from arq_avisos where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            cmdDelete = Database.Item("DBCentral").NewCommand(" delete from arq_descuentos_personales where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
            ' arq_COLEGIADOS goes last, after every table that holds its id_colegiado has been
            ' cleared.
            cmdDelete = Database.Item("DBCentral").NewCommand(" delete from arq_COLEGIADOS where id_colegiado=" & iIdCol.ToString)

            Database.Item("DBCentral").ExecuteQuery(cmdDelete)
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Installs a runtime from an MSI shipped in the startup folder, choosing the package by OS
    ''' major version. If the file is missing, nothing is run.
    ''' </summary>
    Private Sub ComprobarInstalacionWSE()
        Dim strPathMsi As String
        Dim bVista As Boolean
        Dim existeWSEvista As Boolean
        Dim strInstallString As String


        Try

            ' A major version of 6 or above selects the 3.0 package, and anything lower selects
            ' the 2.0 SP3 package. For example, 6.1 gives 3.0 and 5.1 gives 2.0 SP3.
            bVista = Environment.OSVersion.Version.Major >= 6
            If bVista Then
                strPathMsi = Application.StartupPath + "\Microsoft WSE 3.0 Runtime.msi"
                existeWSEvista = System.IO.File.Exists(strPathMsi)
                If existeWSEvista Then
                    strInstallString = Application.StartupPath + "\Microsoft WSE 3.0 Runtime.msi"
                    ' The MSI path itself is passed as the program, with " /PASSIVE" as its
                    ' argument. Both branches use the same two Boolean flags.
                    Generic.ServiceComponents.Utilities.ExecuteCommandLineAppWithArguments(strInstallString, True, False, " /PASSIVE")

                End If
            Else
                strPathMsi = Application.StartupPath + "\Microsoft WSE 2.0 SP3 Runtime.msi"
                existeWSEvista = System.IO.File.Exists(strPathMsi)
                If existeWSEvista Then
                    strInstallString = Application.StartupPath + "\Microsoft WSE 2.0 SP3 Runtime.msi"
                    Generic.ServiceComponents.Utilities.ExecuteCommandLineAppWithArguments(strInstallString, True, False, " /PASSIVE")
                End If
                ' Deleting the leftover SP2 package has its own Try, so a failure here is ignored
                ' and never reaches the outer handler.
                Try
                    System.IO.File.Delete(Application.StartupPath + "\Microsoft WSE 2.0 SP2 Runtime.msi")
                Catch ex2 As Exception
                    'problemones con derechos de admin en xp. al borrarlo se le <ullen...
                End Try

            End If
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Unlike the data steps, this step's wrapping exception carries no message.
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Replaces old desktop shortcuts with a new "TorneRa 2014" one and clears old entries from the
    ''' Programs menu. Errors are logged but never rethrown, so a shortcut problem never interrupts
    ''' the caller.
    ''' </summary>
    Private Sub BorrarAccesoDirectoCdInstalacion()
        Try
            Dim strUserAllUsersDesktop As String
            Dim strAllUsersPrograms As String
            ' DesktopDirectory and Programs are both resolved for the current user.
            strUserAllUsersDesktop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

            strAllUsersPrograms = Environment.GetFolderPath(Environment.SpecialFolder.Programs)

            ' Old shortcuts are removed before the new one is created, because the "TorneRa*"
            ' pattern would also match and delete the new "TorneRa 2014" shortcut.
            Generic.ServiceComponents.IOUtils.DeleteFilesWithExtensionInDirectories(strUserAllUsersDesktop, "Tornera 1.0*", False)
            Generic.ServiceComponents.IOUtils.DeleteFilesWithExtensionInDirectories(strUserAllUsersDesktop, "TorneRa*", False)
            Generic.ServiceComponents.IOUtils.DeleteFilesWithExtensionInDirectories(strUserAllUsersDesktop, "TorneRa*", False)
            Generic.ServiceComponents.IOUtils.DeleteFilesWithExtensionInDirectories(strUserAllUsersDesktop, "TorneRa*", False)
            Dim strProgramFile As String
            ' The shortcut targets TorneRa.Exe one folder above the startup folder.
            strProgramFile = Application.StartupPath + "\..\TorneRa.Exe"
            ' blnDesktop_ is True, so the link is placed on the desktop reported by WScript.Shell
            ' and the folder argument is not used.
            CreateShortCut("TorneRa 2014", strProgramFile, True, "", "", "", "", "", "")


            ' Only the "TorneRa 1.0" subfolder of Programs is searched.
            Generic.ServiceComponents.IOUtils.DeleteFilesWithExtensionInDirectories(strAllUsersPrograms + "\TorneRa 1.0", "Tornera 1.0*", False)


        Catch exSaved As LogSavedException
            '   throw nothing
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            '  throw nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds a .lnk file through the WScript.Shell COM object using late binding, so member names
    ''' are only checked at run time. The link goes into the desktop special folder when blnDesktop_
    ''' is set, otherwise into strPath_, with ".lnk" appended to the name. There is no Try here, so
    ''' errors go to the caller.
    ''' </summary>
    Private Sub CreateShortCut(ByVal strLinkName_ As String, ByVal strTargetPath_ As String, ByVal blnDesktop_ As Boolean, Optional ByVal strPath_ As String = "", Optional ByVal strArguments_ As String = "", Optional ByVal strDescription_ As String = "", Optional ByVal strHotKey_ As String = "", Optional ByVal strIconLocation_ As String = "", Optional ByVal strWorkingDirectory_ As String = "")
        Dim objShell As Object = CreateObject("WScript.shell")
        Dim path As Object
        ' Create the shortcut
        Dim objShortCut As Object
        If blnDesktop_ Then
            path = objShell.SpecialFolders("Desktop")
            objShortCut = objShell.CreateShortcut(path & "\" & strLinkName_ & ".lnk")
        Else
            objShortCut = objShell.CreateShortcut(strPath_ & "\" & strLinkName_ & ".lnk")
        End If
        With objShortCut

            .Description = strLinkName_
            .HotKey = strHotKey_
            .TargetPath = strTargetPath_
            .WindowStyle = 1 'ventana normal
            .WorkingDirectory = strWorkingDirectory_
            ' The ",0" suffix picks the first icon embedded in the target executable.
            .IconLocation = strTargetPath_ & ",0"
            .Save()
        End With

    End Sub

    ''' <summary>
    ''' Adds id_delegacion_economica to Conceptos_Economicos. Any failure, including the column
    ''' already existing, is swallowed, so the step can safely run again.
    ''' </summary>
    Private Sub InsertarColumnaDelegacionEconomicaConceptosEconomicos()
        Dim cmd As IDbCommand

        Try
            Dim instruc As String = "ALTER TABLE Conceptos_Economicos ADD  id_delegacion_economica int  "
            cmd = Generic.Databases.Database.Item("DBCentral").NewCommand()

            cmd.CommandText = instruc
            Database.Item("DBCentral").ExecuteQuery(cmd)
        Catch ex As Exception
            'es normal, la primera vez indicarara que ya existe la columna nueva, las restantes que hubo error
        Finally
            ' cmd stays Nothing if NewCommand throws, which is why it is checked before Dispose.
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Runs the version 8 steps in this order. InsertarColumnaIrpfMinutas and
    ''' InsertarIndiceEstadosDocumentos never raise, because they swallow their own errors.
    ''' </summary>
    Public Sub Actualizacion_8()

        Try

            InsertarColumnaIrpfMinutas()
            BorrarOrganismosAutonomosIndeseadosEnMaster()
            InsertarIndiceEstadosDocumentos()


        Catch exSaved As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub InsertarColumnaIrpfMinutas()
        Dim cmd As IDbCommand

        Try
            ' Any failure here is swallowed, so a column that already exists does not stop version
            ' 8.
            Dim instruc As String = "ALTER TABLE Minutas ADD  Id_Irpf int "
            cmd = Generic.Databases.Database.Item("DBCentral").NewCommand()

            cmd.CommandText = instruc
            Database.Item("DBCentral").ExecuteQuery(cmd)
        Catch ex As Exception
            'es normal, la primera vez indicarara que ya existe la columna nueva, las restantes que hubo error
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try
    End Sub
    Private Sub InsertarIndiceEstadosDocumentos()
        Dim cmd As IDbCommand

        Try
            ' CREATE INDEX fails if the index already exists, and that failure is swallowed below.
            Dim instruc As String = "CREATE INDEX [Id_objeto_unico_workflow] on estados_documentos (Id_objeto_unico_workflow)"
            cmd = Generic.Databases.Database.Item("DBCentral").NewCommand()

            cmd.CommandText = instruc
            Database.Item("DBCentral").ExecuteQuery(cmd)
        Catch ex As Exception
            'es normal, la primera vez indicarara que ya existe la columna nueva, las restantes que hubo error
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try
    End Sub

#End Region ' Versión 8

#Region " Versión 9 "

    ''' <summary>
    ''' Runs the version 9 steps in order. CreaPreferenciasAlmacenDocumentacionFisica rethrows as a
    ''' LogSavedException, which lands in the ShowError handler and skips every later step,
    ''' including table creation and the NumeroExpedientesRecientes default. The other steps swallow
    ''' their own errors.
    ''' </summary>
    Public Sub Actualizacion_9()

        Try
            InsertarColumnasAntecedenteYAlmacen()
            CreaPreferenciasAlmacenDocumentacionFisica()
            CreaTablaContadoresDocumento()
            CreaTablaObraOficial()
            ComprobarInstalacionDHTMLlVista()

            ' This value is a String. An empty value means the attribute was never set, and only
            ' then is it set to "2", so an existing setting survives reruns.
            Dim iNumeroExpedientesRecientes As String = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("NumeroExpedientesRecientes")

            If iNumeroExpedientesRecientes = "" Then
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("NumeroExpedientesRecientes", CStr(2))
            End If


        Catch exSaved As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the nullable columns Id_Delegacion_Almacen and Antecedente (up to 8 characters) to
    ''' Expedientes.
    ''' </summary>
    Private Sub InsertarColumnasAntecedenteYAlmacen()
        Dim cmd As IDbCommand

        Try
            ' The first ALTER has its own Try, so if it fails, the Antecedente column is still
            ' attempted.
            Dim instruc As String = "ALTER TABLE Expedientes ADD  Id_Delegacion_Almacen int null"

            cmd = Database.Item("DBCentral").NewCommand()
            cmd.CommandText = instruc
            Try
                Database.Item("DBCentral").ExecuteQuery(cmd)
            Catch exAlmacen As Exception
                'es normal, la columna ya puede existir
            End Try

            instruc = "ALTER TABLE Expedientes ADD  Antecedente varchar(8) null"

            cmd = Database.Item("DBCentral").NewCommand()
            cmd.CommandText = instruc
            ' A failure on this second ALTER is swallowed by the outer Catch.
            Database.Item("DBCentral").ExecuteQuery(cmd)
        Catch ex As Exception
            'es normal, la primera vez indicarara que ya existe la columna nueva, las restantes que hubo error
        Finally
            cmd = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' One Try covers every step, and its Catch logs any failure and rethrows it as a
    ''' LogSavedException. If the first update fails, the second update and the Almacen attribute
    ''' are skipped.
    ''' </summary>
    Private Sub CreaPreferenciasAlmacenDocumentacionFisica()
        Dim cmd As IDbCommand = Nothing
        Dim instrucUpdate As String
        Dim instruc As String
        Dim iIdMonidoreAccesoAutorizado As Integer
        Dim iIdDelegacionResidencia As Integer
        Dim strIdDelegacionAlmacen As String
        Try


            ' Rows with a positive id_Expediente and no almacen yet get 5. Rows already set are
            ' left alone, so reruns change nothing. An id_Expediente of 0 is touched by neither
            ' update.
            instrucUpdate = " update expedientes set id_delegacion_almacen=" & CStr(5) & _
            " where id_delegacion_almacen is null and id_Expediente>0"

            cmd = Database.Item("DBCentral").NewCommand()
            cmd.CommandText = instrucUpdate
            Database.Item("DBCentral").ExecuteQuery(cmd)

            ' Ordering by ultima_modificacion_fecha decides which owner's row comes first.
            instruc = " Select id_colegiado from arq_autorizados where espropietario=1 order by ultima_modificacion_fecha"
            cmd = Database.Item("DBCentral").NewCommand()
            cmd.CommandText = instruc
            iIdMonidoreAccesoAutorizado = CInt(Database.Item("DBCentral").GetScalarFromQuery(cmd))
            ' A zero result skips the residence lookup and leaves iIdDelegacionResidencia at 0,
            ' which the range check below turns into 5.
            If iIdMonidoreAccesoAutorizado <> 0 Then

                instruc = " Select id_ultima_residencia from arq_colegiados where id_colegiado =" & iIdMonidoreAccesoAutorizado.ToString
                cmd = Database.Item("DBCentral").NewCommand()
                cmd.CommandText = instruc
                iIdDelegacionResidencia = CInt(Database.Item("DBCentral").GetScalarFromQuery(cmd))
            End If
            ' A residence from 1 to 7 is kept, and anything else falls back to 5. For example, 3
            ' yields "3" for both the negative-ID update and Almacen, while 0 or 9 yields 5.
            If iIdDelegacionResidencia >= 1 And iIdDelegacionResidencia <= 7 Then
                strIdDelegacionAlmacen = CStr(iIdDelegacionResidencia)
            Else
                iIdDelegacionResidencia = 5
                strIdDelegacionAlmacen = iIdDelegacionResidencia.ToString
            End If

            ' Expedientes with a negative ID and no almacen yet receive the chosen delegation.
            instrucUpdate = " update expedientes set id_delegacion_almacen=" & CStr(iIdDelegacionResidencia) & _
            " where id_delegacion_almacen is null and id_Expediente<0"


            cmd = Database.Item("DBCentral").NewCommand()
            cmd.CommandText = instrucUpdate
            Database.Item("DBCentral").ExecuteQuery(cmd)

            ' Almacen is written only when it is empty, so an existing setting is kept.
            If SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("Almacen") = "" Then
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("Almacen", strIdDelegacionAlmacen)
            End If

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException(ex.Message)
        Finally
            cmd = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs msiexec on dhtmled.msi from the startup folder when the file is present. Every
    ''' exception is swallowed, so this step never stops version 9.
    ''' </summary>
    Private Sub ComprobarInstalacionDHTMLlVista()
        Dim strPathMsi As String

        Dim existeDHTMLVISTA As Boolean
        Dim strInstallString As String

        Try


            strPathMsi = Application.StartupPath + "\dhtmled.msi"
            existeDHTMLVISTA = System.IO.File.Exists(strPathMsi)
            If existeDHTMLVISTA Then
                ' The path is wrapped in quote characters so a startup folder containing spaces
                ' stays a single argument. /QUIET suppresses the installer UI.
                strInstallString = "msiexec /i " + Chr(34) + Application.StartupPath + "\dhtmled.msi" + Chr(34) + " /QUIET"
                Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(strInstallString, True, False)
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Creates Documentos_Contadores keyed on (Id_Expediente, Id_documento) and seeds it from
    ''' documentos. Both statements share one Try, so the copy runs only when CREATE succeeds. If
    ''' the table already exists, the copy is skipped and no rows are duplicated.
    ''' </summary>
    Private Sub CreaTablaContadoresDocumento()
        Dim cmd As IDbCommand = Nothing
        Dim instruc As String
        Try
            instruc = "CREATE TABLE Documentos_Contadores (Id_Expediente Long NOT NULL," & _
            "Id_documento Byte NOT NULL," & _
            "  Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Expediente,id_Documento))"
            cmd = Database.Item("DBCentral").NewCommand()
            cmd.CommandText = instruc
            Database.Item("DBCentral").ExecuteQuery(cmd)

            ' Copies only the key and audit columns from every row of documentos.
            instruc = " INSERT INTO Documentos_Contadores (Id_Expediente,Id_documento,Ultima_Modificacion_Fecha , Ultima_Modificacion_Usuario) "
            instruc += " SELECT Id_Expediente,Id_documento,Ultima_Modificacion_Fecha , Ultima_Modificacion_Usuario FROM documentos "

            cmd = Database.Item("DBCentral").NewCommand()
            cmd.CommandText = instruc
            Database.Item("DBCentral").ExecuteQuery(cmd)
        Catch ex As Exception
            'si el historial de documentos ya estaba en orden 
        Finally
            cmd = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Creates Documentos_DatosTecnicos_ObraOficial with the same composite key as the counters
    ''' table. Any failure, such as the table already existing, is swallowed.
    ''' </summary>
    Private Sub CreaTablaObraOficial()
        Dim cmd As IDbCommand = Nothing
        Dim instruc As String
        Try
            instruc = " CREATE TABLE [Documentos_DatosTecnicos_ObraOficial] ( [Id_Expediente] Long NOT NULL , [Id_Documento] byte NOT NULL ," & _
" [Id_Tipo] byte NULL , [Pc] float NULL , [Hb] float NULL , [Fecha] datetime NULL ," & _
" [Vivienda_Social] byte NULL , [Expediente_Admin] byte NULL , [Porcen_Vivienda_Social] float NULL ," & _
" [Porcen_Expediente_Admin] float NULL ," & _
" [Ultima_Modificacion_Fecha] datetime NOT NULL , [Ultima_Modificacion_Usuario] varchar (50) , PRIMARY KEY (Id_Expediente,id_Documento)) "

            cmd = Database.Item("DBCentral").NewCommand()
            cmd.CommandText = instruc
            Database.Item("DBCentral").ExecuteQuery(cmd)
        Catch ex As Exception
            'si el historial de documentos ya estaba en orden 
        Finally
            cmd = Nothing
        End Try

    End Sub

#End Region ' Versión 9
    ''' <summary>
    ''' If a LogSavedException reaches this handler, the user sees the translated update error. Any
    ''' other exception is logged and rethrown as a LogSavedException.
    ''' </summary>
    Public Sub Actualizacion_10()
        Try

        Catch exSaved As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

End Class
