' Runs the upgrade steps for versions 2 to 7 of the central database, plus some file moves and
' clean-ups in the application folders. Each public Actualizacion_N method calls the private
' helpers for its version in a fixed order. Every database helper gets a fresh IDbCommand from
' Database("DBCentral"), runs its SQL, ignores any failure so the next step still runs, and
' disposes the command in Finally. The version methods log any other exception to the remote log
' and rethrow it as a LogSavedException. When a LogSavedException reaches a version method, it
' shows the resource error message instead of rethrowing.
Imports Generic.Databases
Imports Generic.Singleton
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server
Imports Generic.Update
Imports System.Data.OleDb
Imports Generic.AppUpdater
Imports Generic.Security
Imports Generic.DataConversions
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Access
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Gui.Forms


Partial Public Class Actualizaciones

    ''' <summary>
    ''' Runs only when the 'Conceptos_Economicos' row in secuencias has a positive counter. It flips
    ''' the sign of two sequence counters and then passes six table and column pairs to
    ''' Consultas.dbCmdProblemaSecuencias, executing each command it returns.
    ''' </summary>
    Private Sub CorregirSecuenciaConceptosEconomicos()
        Dim cmdImp As IDbCommand = Nothing
        Try
            Dim strQuery As String = "Select Cuenta_actual from secuencias where descripcion_secuencia = 'Conceptos_Economicos' "
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            ' A zero or negative Cuenta_actual skips the whole block, so a second run after the
            ' sign flip below does nothing. That is the case when the flip has already left the
            ' value negative.
            Dim contador As Integer = Database("DBCentral").GetScalarFromQuery(cmdImp)

            If contador > 0 Then
                Dim strSet As String
                ' When the audit columns are absent, strSet stays Nothing and is passed that way
                ' to every dbCmdProblemaSecuencias call below.
                If Audit.IsAuditColumnsPresent Then
                    strSet = Audit.GetSqlUpdateValuesStringForAuditColumns("temp")
                End If

                ' For example, a counter of 120 becomes -120, in both the 'Conceptos_Economicos'
                ' and 'Minutas' rows. This happens before the per-table commands run.
                strQuery = "Update Secuencias set Cuenta_Actual = Cuenta_actual * -1 where descripcion_secuencia = 'Conceptos_Economicos' OR descripcion_secuencia = 'Minutas'"
                cmdImp.Dispose()
                cmdImp = Database("DBCentral").NewCommand
                cmdImp.CommandText = strQuery
                Database("DBCentral").ExecuteQuery(cmdImp)

                cmdImp.Dispose()
                ' Each call disposes the previous command before replacing it. Minutas is sent
                ' twice, once with id_concepto and once with id_minuta. The first failure jumps to
                ' the empty Catch, so the pairs after it are skipped.
                cmdImp = Consultas.dbCmdProblemaSecuencias("Conceptos_economicos", "id_concepto", strSet)
                Database("DBCentral").ExecuteQuery(cmdImp)

                cmdImp.Dispose()
                cmdImp = Consultas.dbCmdProblemaSecuencias("Conceptos_economicos_visado", "id_concepto", strSet)
                Database("DBCentral").ExecuteQuery(cmdImp)

                cmdImp.Dispose()
                cmdImp = Consultas.dbCmdProblemaSecuencias("Conceptos_economicos_Contabilidad", "id_concepto", strSet)
                Database("DBCentral").ExecuteQuery(cmdImp)

                cmdImp.Dispose()
                cmdImp = Consultas.dbCmdProblemaSecuencias("Minutas", "id_concepto", strSet)
                Database("DBCentral").ExecuteQuery(cmdImp)

                cmdImp.Dispose()
                cmdImp = Consultas.dbCmdProblemaSecuencias("Minutas", "id_minuta", strSet)
                Database("DBCentral").ExecuteQuery(cmdImp)

            End If

        Catch ex As Exception
        Finally
            ' Runs on success and on a swallowed failure alike, so the last command handed out is
            ' always released.
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Adds entity 6 to both the entities table and the organisms table with fixed values. It runs
    ''' only when no organism row with id 6 exists yet.
    ''' </summary>
    Private Sub InsertarEntidadDelegacionSantiago()
        Dim cmdImp As IDbCommand = Nothing
        Try

            Dim strQuery As String = "Select count(*) from datos_entidades_organismos where id_entidad = 6"
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            ' The check reads only datos_entidades_organismos. If the first insert throws, the
            ' Catch also skips the second insert.
            If Database("DBCentral").GetScalarFromQuery(cmdImp) = 0 Then
                cmdImp.CommandText = "insert into datos_entidades_entidades values(6,2,'Q1575005B','DELEGACION SANTIAGO',now,'sa')"
                Database("DBCentral").ExecuteQuery(cmdImp)
                cmdImp.CommandText = "insert into datos_entidades_organismos values(6,'DELEGACION DE SANTIAGO DE COMPOSTELA',16,now,'sa')"
                Database("DBCentral").ExecuteQuery(cmdImp)
            End If

        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Makes sure the BuzonTortafen document type exists, with names for language ids 1 and 2 and a
    ''' link to document groups. Each of the four inserts is guarded by its own count(*) check, so
    ''' rerunning adds nothing already present.
    ''' </summary>
    Private Sub InsertarBuzonTortafenTiposDocumentacionGruposDocumentales()
        Dim cmdImp As IDbCommand = Nothing
        Try


            Dim strQuery As String = "Select count(*) from tipos_Documentacion where id_documentacion = " & CInt(EvlaRex.Entidades.Actuaciones.InventarioDocumentacion.BuzonTortafen) & ""
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            ' The enum value is converted with CInt and joined into the SQL text as the id. The
            ' same id is used in all four checks and inserts.
            If Database("DBCentral").GetScalarFromQuery(cmdImp) = 0 Then
                cmdImp.CommandText = "insert into tipos_documentacion values( " & CInt(EvlaRex.Entidades.Actuaciones.InventarioDocumentacion.BuzonTortafen) & ",'Buzon Tortafen',1,1,now(),null,now,'sa')"
                Database("DBCentral").ExecuteQuery(cmdImp)
            End If

            strQuery = "Select count(*) from tipos_documentacion_idiomas where id_idioma=1 and id_documentacion = " & CInt(EvlaRex.Entidades.Actuaciones.InventarioDocumentacion.BuzonTortafen) & ""
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            If Database("DBCentral").GetScalarFromQuery(cmdImp) = 0 Then
                cmdImp.CommandText = "insert into tipos_documentacion_idiomas values( " & CInt(EvlaRex.Entidades.Actuaciones.InventarioDocumentacion.BuzonTortafen) & ",1,' Buzón Tortafen',NOW(),'sa')"
                Database("DBCentral").ExecuteQuery(cmdImp)
            End If

            strQuery = "Select count(*) from tipos_Documentacion_idiomas where id_idioma=2 and id_documentacion = " & CInt(EvlaRex.Entidades.Actuaciones.InventarioDocumentacion.BuzonTortafen) & ""
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            If Database("DBCentral").GetScalarFromQuery(cmdImp) = 0 Then
                cmdImp.CommandText = "insert into tipos_documentacion_idiomas values( " & CInt(EvlaRex.Entidades.Actuaciones.InventarioDocumentacion.BuzonTortafen) & ",2,' Buzón Tortafen',NOW(),'sa')"
                Database("DBCentral").ExecuteQuery(cmdImp)
            End If

            strQuery = "Select count(*) from tipos_grupos_documentales_documentacion where id_documentacion = " & CInt(EvlaRex.Entidades.Actuaciones.InventarioDocumentacion.BuzonTortafen) & ""
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            If Database("DBCentral").GetScalarFromQuery(cmdImp) = 0 Then
                ' Copies the set of existing group ids from this same table, one row per distinct
                ' group. Each row has opcional 0, visible 1 and orden 0. With groups 1, 3 and 5
                ' present, three rows are added. With an empty table, nothing is added.
                cmdImp.CommandText = "insert into tipos_grupos_documentales_documentacion  select distinct id_grupo_documental, " & CInt(EvlaRex.Entidades.Actuaciones.InventarioDocumentacion.BuzonTortafen) & " as id_documentacion,0 as opcional, 1 as visible,0 as orden, NOW() as fecha_inicial, NULL as fecha_final, NOW() as ultima_modificacion_fecha,'sa' as ultima_modificacion_usuario From tipos_grupos_documentales_documentacion "
                Database("DBCentral").ExecuteQuery(cmdImp)
            End If

        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Moves every file whose name starts with tx11 from the parent of the current directory into
    ''' the current directory. It then deletes whatever tx11 files are still left in the parent. Any
    ''' I/O error ends the method silently.
    ''' </summary>
    Public Sub CopiarTxtDllsADirectorioAplicacion()
        Try
            Dim directorioActual As String = System.IO.Directory.GetCurrentDirectory()

            Dim directorioPadre As String = System.IO.Directory.GetParent(System.IO.Directory.GetCurrentDirectory()).FullName
            Dim temp() As String = System.IO.Directory.GetFiles(directorioPadre, "tx11*")
            If temp.GetLength(0) > 0 Then
                For k As Byte = 0 To temp.GetLength(0) - 1
                    Dim strNewPath As String
                    ' Maps the path by text replacement. For example, with parent C:\App and
                    ' current C:\App\bin, C:\App\tx11a.dll becomes C:\App\bin\tx11a.dll.
                    strNewPath = temp(k).Replace(directorioPadre, directorioActual)
                    If Not IO.File.Exists(strNewPath) Then
                        System.IO.File.Move(temp(k), strNewPath)
                    End If
                Next
            End If
            ' Lists the parent again after the moves. Files left there already had a copy in the
            ' current directory, so they are deleted rather than moved.
            temp = System.IO.Directory.GetFiles(directorioPadre, "tx11*")
            If temp.GetLength(0) > 0 Then
                For k As Byte = 0 To temp.GetLength(0) - 1
                    System.IO.File.Delete(temp(k))
                Next
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The Try body is empty, so only the handlers take part: a LogSavedException shows the
    ''' localized error, and any other exception is logged remotely and rethrown as a
    ''' LogSavedException.
    ''' </summary>
    Public Sub Actualizacion_2()
        Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            ' The rethrown exception has no message or inner exception, because the details have
            ' already been written to the remote log.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the Impresion column to both books and then asks LogServer to delete log files, passing
    ''' a cutoff of 30 days before the current time.
    ''' </summary>
    Public Sub Actualizacion_3()
        Try

            InsertarColumnaImpresionLibroOrdenes()
            InsertarColumnaImpresionLibroIncidencias()


            ' The two column helpers swallow their own errors, so this clean-up runs even when the
            ' columns already exist.
            LogServer.DeleteOldFilesLog(Now.AddDays(-30))

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Adds a byte column named Impresion to LIBRO_ORDENES. Any failure, such as the column already
    ''' existing on a rerun, is ignored.
    ''' </summary>
    Public Sub InsertarColumnaImpresionLibroOrdenes()
        Dim cmdImp As IDbCommand = Nothing
        Try
            ' Declarar una nueva columna
            Dim strQuery As String = "ALTER TABLE LIBRO_ORDENES ADD  Impresion byte"
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same as the LIBRO_ORDENES step, applied to LIBRO_INCIDENCIAS.
    ''' </summary>
    Public Sub InsertarColumnaImpresionLibroIncidencias()
        Dim cmdImp As IDbCommand = Nothing
        Try
            ' Declarar una nueva columna
            Dim strQuery As String = "ALTER TABLE LIBRO_INCIDENCIAS ADD  Impresion byte"
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub

    Public Sub Actualizacion_4()
        Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Widens seven libro_incidencias columns to varchar(250), one ALTER per command, in the order
    ''' shown. There is no inner Catch here, so the first failing ALTER skips the rest. It is then
    ''' logged and rethrown as a LogSavedException.
    ''' </summary>
    Public Sub Actualizacion_5()
        Dim cmdImp As IDbCommand = Nothing
        Try
            ' Damos mas tamaño al campo
            Dim strQuery As String = "alter table libro_incidencias  alter column Autoridad_Laboral_Receptora varchar(250) "
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

            strQuery = "alter table libro_incidencias  alter column Direccion_Facultativa varchar(250) "
            cmdImp.Dispose()
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

            strQuery = "alter table libro_incidencias  alter column Constructor varchar(250) "
            cmdImp.Dispose()
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

            strQuery = "alter table libro_incidencias  alter column Propietario varchar(250) "
            cmdImp.Dispose()
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

            strQuery = "alter table libro_incidencias  alter column Colegio varchar(250) "
            cmdImp.Dispose()
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

            strQuery = "alter table libro_incidencias  alter column Delegacion varchar(250) "
            cmdImp.Dispose()
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

            strQuery = "alter table libro_incidencias  alter column Oficina_Supervision varchar(250) "
            cmdImp.Dispose()
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            ' Finally still disposes the last command after this rethrow.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The two column helpers run before the user insert. Each helper swallows its own errors, so
    ''' all three are attempted.
    ''' </summary>
    Public Sub Actualizacion_6()
        Try

            InsertarColumnaResenaDocumentosColegiados()
            InsertarColumnaCanalDocumentosColegiados()
            InsertarUsuarioWebCall()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the varchar(250) column resena to Documentos_Colegiados.
    ''' </summary>
    Private Sub InsertarColumnaCanalDocumentosColegiados()
        Dim cmdImp As IDbCommand = Nothing
        Try

            ' Declarar una nueva columna
            Dim strQuery As String = "ALTER TABLE Documentos_Colegiados ADD  resena varchar(250) "
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the tinyint column id_canal to Documentos_Colegiados.
    ''' </summary>
    Private Sub InsertarColumnaResenaDocumentosColegiados()
        Dim cmdImp As IDbCommand = Nothing
        Try

            ' Declarar una nueva columna
            Dim strQuery As String = "ALTER TABLE Documentos_Colegiados ADD  id_canal tinyint "
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the id_entidad of the arq_autorizados row flagged espropietario=1 and inserts the
    ''' 'userwebcall' user for that entity. For example, entity 42 gives values ('userwebcall', …,
    ''' 42, 1, now, 'sa').
    ''' </summary>
    Private Sub InsertarUsuarioWebCall()
        Dim cmdImp As IDbCommand = Nothing
        Try

            Dim strQuery As String
            Dim id_entidad As Integer
            strQuery = " Select id_entidad from arq_autorizados where espropietario=1"
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            id_entidad = Database("DBCentral").GetScalarFromQuery(cmdImp)
            ' A result of 0 means no owning entity was found, and no user is inserted.
            If id_entidad <> 0 Then
                'Insertamos usuario por defecto para arq
                strQuery = "insert into usuarios values ('userwebcall', 'PASSWORD_HASH_PLACEHOLDER'," + id_entidad.ToString + ",1,now,'sa')"
                cmdImp = Database("DBCentral").NewCommand
                cmdImp.CommandText = strQuery
                Database("DBCentral").ExecuteQuery(cmdImp)

            End If

        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Runs four database steps, then ComprobarInstalacionWSE, then
    ''' BorrarAccesoDirectoCdInstalacion, in that order.
    ''' </summary>
    Public Sub Actualizacion_7()
        Try

            InsertarColumnaFechaUltimaSincronizacionServidorArqAutorizados()
            InsertarColumnaFechaUltimaActualizacionServidorActualizacionesExpediente()
            InsertarColumnaDelegacionEconomicaConceptosEconomicos()
            BorrarDatosVisadores()

            ComprobarInstalacionWSE()
            BorrarAccesoDirectoCdInstalacion()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Adds a server-side synchronization date to Arq_Autorizados and fills it from the existing
    ''' fecha_ultima_sincronizacion.
    ''' </summary>
    Private Sub InsertarColumnaFechaUltimaSincronizacionServidorArqAutorizados()
        Dim cmdImp As IDbCommand = Nothing
        Try
            ' Declarar una nueva columna
            Dim strQuery As String = "ALTER TABLE Arq_Autorizados ADD Fecha_Ultima_Sincronizacion_Servidor datetime"
            ' Both statements share one Try, so an ALTER that fails (for example on a rerun) also
            ' skips the backfill.
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

            'Se actualiza el valor de la nueva columna con los que contiene la columna fecha_ultima_sincronizacion
            strQuery = "update Arq_Autorizados set Fecha_Ultima_Sincronizacion_Servidor=fecha_ultima_sincronizacion where Fecha_Ultima_Sincronizacion_Servidor is null"
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same add-then-backfill pattern as for Arq_Autorizados, applied to
    ''' Actualizaciones_Expedientes and its fecha_ultima_actualizacion.
    ''' </summary>
    Private Sub InsertarColumnaFechaUltimaActualizacionServidorActualizacionesExpediente()
        Dim cmdImp As IDbCommand = Nothing
        Try
            Dim strQuery As String = "ALTER TABLE Actualizaciones_Expedientes ADD  Fecha_Ultima_Actualizacion_Servidor datetime"
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)

            'Se actualiza el valor de la nueva columna con los que contiene la columna fecha_ultima_actualizacion
            strQuery = "update  Actualizaciones_Expedientes  set Fecha_Ultima_Actualizacion_Servidor=fecha_ultima_actualizacion where Fecha_Ultima_Actualizacion_Servidor is null"
            cmdImp = Database("DBCentral").NewCommand
            cmdImp.CommandText = strQuery
            Database("DBCentral").ExecuteQuery(cmdImp)
        Catch ex As Exception
        Finally
            If Not cmdImp Is Nothing Then cmdImp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Moves the mdb and estructuradocumental folders from the startup folder into a sibling Datos
    ''' folder while showing a splash screen. It then deletes excel.DLL and the ayuda folder. For
    ''' example, with a startup path of C:\Prog\bin, the data goes to C:\Prog\Datos\mdb.
    ''' </summary>
    Public Sub MoverDatos()
        Dim Splash As FormSplash = Nothing
        Try

            ' no realizamos el proceso si el directorio ya existe
            If Not IO.Directory.Exists(Application.StartupPath & "\..\Datos\mdb") Then
                ' The splash and the moves run only while the Datos\mdb target does not exist yet,
                ' so once the move has succeeded, later runs skip them.
                Splash = New FormSplash
                Splash.BackgroundImage = ResourcesPool.GetBitmap(CLAVE_IMAGEN_SPLASH)
                Splash.Cursor = Cursors.WaitCursor
                ' Sizes the form to its bitmap, so the image fills the window exactly.
                Splash.Size = Splash.BackgroundImage.Size
                Splash.StatusText = ResourcesPool.GetString("TextMoviendoDatos")
                Splash.Show()
                Splash.BringToFront()
                ' Lets the splash paint and stay responsive between the blocking directory
                ' operations.
                Application.DoEvents()
                MoveDirectories(Application.StartupPath & "\mdb", Application.StartupPath & "\..\Datos\mdb")
                Application.DoEvents()
                MoveDirectories(Application.StartupPath & "\estructuradocumental", Application.StartupPath & "\..\Datos\EstructuraDocumental")

                Application.DoEvents()
                ' Each leftover folder is deleted in its own Try, so a failed delete neither stops
                ' the other one nor reaches the outer handlers.
                Try
                    If IO.Directory.Exists(Application.StartupPath & "\mdb") Then
                        DeleteDirectories(Application.StartupPath & "\mdb")
                    End If
                Catch ex As Exception
                End Try

                Application.DoEvents()
                Try
                    If IO.Directory.Exists(Application.StartupPath & "\estructuradocumental") Then
                        DeleteDirectories(Application.StartupPath & "\estructuradocumental")
                    End If
                Catch ex As Exception
                End Try

            End If

            'Borramos DLL excel
            Application.DoEvents()
            ' Runs on every call, whether or not the data was moved.
            Try
                If IO.File.Exists(Application.StartupPath & "\excel.DLL") Then
                    IO.File.Delete(Application.StartupPath & "\excel.DLL")
                End If
            Catch ex As Exception
            End Try
            'Borramos Carpeta Ayuda
            Application.DoEvents()
            Try
                If IO.Directory.Exists(Application.StartupPath & "\ayuda") Then
                    DeleteDirectories(Application.StartupPath & "\ayuda")
                End If
            Catch ex As Exception
            End Try


        Catch ex As LogSavedException

            If Not Splash Is Nothing Then
                Splash.Cursor = Cursors.Default
                Splash.Close()
                Splash.Dispose()
                Splash = Nothing
            End If

            ' Already logged, so it is passed on unchanged after the splash is closed.
            Throw ex

        Catch ex As Exception

            ' Closing the splash and setting it to Nothing here lets Finally skip a second close.
            If Not Splash Is Nothing Then
                Splash.Cursor = Cursors.Default
                Splash.Close()
                Splash.Dispose()
                Splash = Nothing
            End If

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException(ex.Message)

        Finally

            ' Closes the splash on the normal path. The catch blocks have already handled it on
            ' the error paths.
            If Not Splash Is Nothing Then
                Splash.Cursor = Cursors.Default
                Splash.Close()
                Splash.Dispose()
                Splash = Nothing
            End If

        End Try
    End Sub

End Class
