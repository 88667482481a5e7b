' Applies the database and preference changes for updates 11 to 15, where each public
' Actualizacion_N runs its steps in a fixed order inside one Try. Preference steps read an
' attribute through Utilidades and write a default only when it is empty, so values a user already
' has survive a rerun. Schema steps send ALTER, CREATE, UPDATE or DELETE text to the "DBCentral"
' database, and most of them swallow any exception, so a change that was already applied fails
' quietly. Steps that report failures log them through LogClient and throw LogSavedException,
' which the calling Actualizacion_N catches to show a localized error message.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Security
Imports Generic.ServiceComponents
Imports Generic.Security.Cryptography
Imports Gui.Forms

Imports System.Text
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.Arquitectos


Partial Public Class Actualizaciones


    ''' <summary>
    ''' The preference steps run in this order. A plain exception inside a step is logged there and
    ''' turned into LogSavedException, which lands in the first Catch below. The user then sees one
    ''' message, the remaining steps are skipped, and this method returns normally, so its caller
    ''' gets no exception. A LogSavedException raised by a Utilidades call inside a step is handled
    ''' in that step instead, and the next step still runs.
    ''' </summary>
    Public Sub Actualizacion_11()
        Try
            CreaPreferenciasTipoPeticionToken()
            ActualizarNumeroDocumentosRecentesPantallaInicio()
            CrearOrdenacionExplorador()
            ActualizarNumeroMesesAtrasExplorador()
            ActualizarNumeroColumnasIncidencias()
        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' This is reached only for exceptions that are not already LogSavedException, such as
            ' one thrown while showing the message. The original is logged remotely and replaced,
            ' so the caller always receives LogSavedException.
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub CreaPreferenciasTipoPeticionToken()
        Try

            ' In Visual Basic, comparing Nothing with "" by = gives True, so an attribute that is
            ' missing is treated the same as one stored empty.
            Dim valor As String = Utilidades.DameValorDeAtributo("PeticionTokenTortafen")
            If valor = "" Then
                ' The default is written only for an empty value, so a value the user already
                ' chose is left alone when the update runs again.
                Utilidades.ActualizaValorDeAtributo("PeticionTokenTortafen", "1")
            End If


        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Private Sub ActualizarNumeroDocumentosRecentesPantallaInicio()
        Try
            Dim valor As String
            valor = Utilidades.DameValorDeAtributo("NumeroExpedientesRecientes")
            ' Unlike the other preference steps, this also raises low counts. For example, "2"
            ' becomes "5", while "4" or "10" is kept. The comparison is exact text, so a value
            ' such as " 3" does not match.
            If valor = "1" Or valor = "2" Or valor = "3" Or valor = "" Then
                Utilidades.ActualizaValorDeAtributo("NumeroExpedientesRecientes", "5")
            End If


        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Private Sub ActualizarNumeroColumnasIncidencias()
        Try

            ' As in the other steps, the default "2" is written only when the attribute is empty
            ' or missing.
            Dim valor As String = Utilidades.DameValorDeAtributo("ColumnasIncidencias")
            If valor = "" Then
                Utilidades.ActualizaValorDeAtributo("ColumnasIncidencias", "2")
            End If


        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Private Sub ActualizarNumeroMesesAtrasExplorador()
        Try

            ' The attribute name is used exactly as stored, so any other reader of this preference
            ' must use the same spelling.
            Dim valor As String = Utilidades.DameValorDeAtributo("ExploraradorMesesAtrasFecha")
            If valor = "" Then
                Utilidades.ActualizaValorDeAtributo("ExploraradorMesesAtrasFecha", "6")
            End If


        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Private Sub CrearOrdenacionExplorador()
        Try

            ' The default "0" is written only when no ordering has been stored yet.
            Dim valor As String = Utilidades.DameValorDeAtributo("ExploraradorTortafenOrden")
            If valor = "" Then
                Utilidades.ActualizaValorDeAtributo("ExploraradorTortafenOrden", "0")
            End If


        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' EliminaTiposAreasGeograficasExtranjeras logs its own errors and then throws
    ''' LogSavedException, which the handler here catches.
    ''' </summary>
    Public Sub Actualizacion_12()
        Try
            ' This is the only step of this update. If any delete failed, it throws
            ' LogSavedException once at the end, and that is shown as a message here instead of
            ' propagating.
            EliminaTiposAreasGeograficasExtranjeras()
        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The uninstall entry is looked up under HKEY_LOCAL_MACHINE. If the key is absent, OpenSubKey
    ''' returns Nothing and nothing is run.
    ''' </summary>
    Private Sub DesinstalarIkey()
        Try

            'mediante la clave de registro
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{6257E290-5E8E-11D4-9B8D-00D0B72459DD}")
            If Not regKey Is Nothing Then
                ' RegistryKey.GetValue returns Nothing when the value name does not exist, so
                ' uninstallString can be Nothing even when the key is present.
                Dim uninstallString As String = regKey.GetValue("UninstallString")
                ' This first runs the uninstall command stored in the registry. It then opens
                ' appwiz.cpl, the Windows Programs and Features control panel. The Boolean
                ' arguments are passed as they stand to ExecuteCommandLineApp.
                Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(uninstallString, True, False)
                Generic.ServiceComponents.Utilities.ExecuteCommandLineApp("appwiz.cpl", True, True)

            End If

        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Every delete has its own Try, so a failure on one table or id list does not stop the others.
    ''' Failures are logged, and once all deletes have run a LogSavedException reports them to the
    ''' caller. Running this again only deletes rows that are still
    ''' present.
    ''' </summary>
    Private Sub EliminaTiposAreasGeograficasExtranjeras()
        ' This flag collects failures across the independent deletes below, so one bad statement
        ' marks the whole step as failed without stopping the rest.
        Dim fallo As Boolean = False
        Try
            Dim sqlQuery As String
            Dim comm As IDbCommand


            Try
                ' For each id list, the _idiomas table is cleared before TIPOS_aREAS_GEOGRAFICAS.
                ' That way no language row is left for a removed id_Area, and any constraint from
                ' that table cannot block the second delete.
                sqlQuery = "delete  from TIPOS_aREAS_GEOGRAFICAS_idiomas where id_Area in (998,9995,9996,9997,60000,60001)"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                fallo = True
            End Try
            Try
                sqlQuery = "delete  from TIPOS_aREAS_GEOGRAFICAS where id_Area in (998,9995,9996,9997,60000,60001)"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                fallo = True
            End Try

            Try
                ' This is the same two-table pair for a second list of area ids, again deleting
                ' the language rows first.
                sqlQuery = "delete  from TIPOS_aREAS_GEOGRAFICAS_idiomas where id_Area in (98,995,996,997)"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                fallo = True
            End Try
            Try
                sqlQuery = "delete  from TIPOS_aREAS_GEOGRAFICAS where id_Area in (98,995,996,997)"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                fallo = True
            End Try


            Try
                ' Id 103 appears in this list and again in the last one. By the time the later
                ' delete runs, it finds no row for 103, which is harmless.
                sqlQuery = "delete  from TIPOS_aREAS_GEOGRAFICAS_idiomas where id_Area in (80,95,96,103)"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                fallo = True
            End Try
            Try
                sqlQuery = "delete  from TIPOS_aREAS_GEOGRAFICAS where id_Area in (80,95,96,103)"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                fallo = True
            End Try
            Try
                ' This is the last pair of deletes. As in the others, a failure only sets fallo,
                ' so the remaining delete still runs.
                sqlQuery = " delete  from TIPOS_aREAS_GEOGRAFICAS_idiomas where id_Area in (101,102,104,105,103,106)"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                fallo = True
            End Try
            Try
                sqlQuery = " delete  from TIPOS_aREAS_GEOGRAFICAS where id_Area in (101,102,104,105,103,106)"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                fallo = True
            End Try


        Catch ex As LogSavedException

        Catch ex As Exception

        End Try
        ' This Throw is placed after the Try, so the empty handlers above cannot swallow it. It is
        ' how Actualizacion_12 learns that a delete failed.
        If fallo Then Throw New LogSavedException

    End Sub

    ''' <summary>
    ''' The column is added before the preference is set. Both steps run even if the column already
    ''' exists, because the first one swallows every exception.
    ''' </summary>
    Public Sub Actualizacion_13()
        Try
            InsertaColumnaEnvioAdministracionEnDocumento()
            ActualizarAtributoEnvioAdministracionenPreferencias()
        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    Private Sub InsertaColumnaEnvioAdministracionEnDocumento()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try
            ' If Envio_Administracion already exists, the ALTER fails, and the empty Catch makes a
            ' rerun of this update harmless.
            sqlQuery = "ALTER TABLE Documentos ADD  Envio_Administracion Byte null"
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub
    Private Sub ActualizarAtributoEnvioAdministracionenPreferencias()
        Try
            ' EnvioAdministracion defaults to "1" only when it has no stored value.
            Dim valor As String = Utilidades.DameValorDeAtributo("EnvioAdministracion")
            If valor = "" Then
                Utilidades.ActualizaValorDeAtributo("EnvioAdministracion", "1")
            End If


        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Each of the four helpers swallows its own errors. The inner Try then swallows errors from
    ''' the id_periodo change, so in practice this update seldom reaches its outer handlers.
    ''' </summary>
    Public Sub Actualizacion_14()
        Try
            InsertaColumnaSinBasicoVisadoEnBaremacion()
            InsertaColumnasObligatorioEnTiposDocumentosTitulos()
            InsertaColumnasPrecioFijoEnTiposDocumentosTitulos()
            InsertaColumnasPrecioEnTiposDocumentosTitulos()
            Try
                Dim sqlQuery As String
                Dim comm As IDbCommand
                ' The ALTER and UPDATE share one Try. If the column already exists, the ALTER
                ' throws and the UPDATE is skipped.
                sqlQuery = "ALTER TABLE TIPOS_Baremacion_Intervalos_Coeficientes ADD  id_periodo byte null"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery
                Database.Item("DBCentral").ExecuteQuery(comm)
                ' Only rows where id_periodo is null get 1, so existing values are kept. For
                ' example, rows with id_periodo null and 2 end up as 1 and 2.
                sqlQuery = "update TIPOS_Baremacion_Intervalos_Coeficientes set  id_periodo=1 where id_periodo is null"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery
                Database.Item("DBCentral").ExecuteQuery(comm)
            Catch ex As Exception

            End Try
        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    Private Sub InsertaColumnaSinBasicoVisadoEnBaremacion()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try
            sqlQuery = "ALTER TABLE baremacion ADD  Sin_Basico_Visado Byte null"
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub
    Private Sub InsertaColumnasObligatorioEnTiposDocumentosTitulos()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try
            ' The UPDATE follows in the same Try. If Obligatorio already exists, the ALTER fails
            ' and the flags are not set again, so values changed later survive a rerun.
            sqlQuery = "ALTER TABLE tipos_documentos_titulos ADD  Obligatorio Byte null"
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

            'Seteamos los obligatorios
            sqlQuery = " UPDATE TIPOS_DOCUMENTOS_TITULOS SET OBLIGATORIO=1 WHERE Id_Tipo_Documento_Titulo IN (7,19,35,39,46,58,59,60,61,62)"
            ' Exactly the ten listed Id_Tipo_Documento_Titulo values get Obligatorio=1. Every
            ' other row keeps null.
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub

    Private Sub InsertaColumnasPrecioFijoEnTiposDocumentosTitulos()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try
            sqlQuery = "ALTER TABLE tipos_documentos_titulos ADD  Precio_Fijo Byte null"
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

            'Seteamos el precio para el dni a 1
            sqlQuery = " UPDATE TIPOS_DOCUMENTOS_TITULOS SET PRECIO_FIJO=1 WHERE Id_Tipo_Documento_Titulo=" & 7
            ' The & joins the number into the text, producing "...WHERE
            ' Id_Tipo_Documento_Titulo=7". Only that row gets Precio_Fijo=1.
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)


        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub
    Private Sub InsertaColumnasPrecioEnTiposDocumentosTitulos()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try
            ' Precio is a float column, unlike the Byte flags added above. As in the other
            ' helpers, the UPDATE runs only when the ALTER succeeds.
            sqlQuery = "ALTER TABLE tipos_documentos_titulos ADD  Precio float null"
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

            'Seteamos el precio para el dni a 0
            sqlQuery = " UPDATE TIPOS_DOCUMENTOS_TITULOS SET PRECIO=0 WHERE Id_Tipo_Documento_Titulo=" & 7
            ' This sets Precio=0 for Id_Tipo_Documento_Titulo 7, the same row that gets
            ' Precio_Fijo=1.
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' The steps run in this order. Every helper here swallows its own exceptions, so they all run
    ''' even when earlier ones fail on schema that already exists.
    ''' </summary>
    Public Sub Actualizacion_15()
        Try
            ModificaColumnaExpedienteCodigoYAntecedente()
            CreaTablaEntregasObservaciones()
            InsertarSecuenciaObservaciones()
            InsertaColumnaExpedienteCodigoArchivo()
            CreaTablaEntregasObservacionesMotivos()

        Catch ex As LogSavedException
            'Grabamos la excepción en los logs del cliente y continuamos  
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            'Ocurrio una excepción , la registramos
            'y lanzamos una excepción en este punto
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
 
    Private Sub ModificaColumnaExpedienteCodigoYAntecedente()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try

            ' Expediente_Codigo is widened without a null clause, while Antecedente is declared
            ' null. Both ALTERs share one Try, so if the first fails the second is skipped.
            sqlQuery = "ALTER TABLE expedientes alter column  Expediente_Codigo varchar(50) "
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

            sqlQuery = "ALTER TABLE expedientes alter column  Antecedente varchar(50) null"
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)
        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub


    Private Sub InsertarSecuenciaObservaciones()
        Try

            Dim sqlQuery As String
            Dim id_secuencia As Integer

            Try


                ' The highest id_secuencia is read so that the new sequence row can take the next
                ' number. If the table has no rows, the CInt conversion throws, the empty Catch
                ' swallows it, and no row is added.
                sqlQuery = "select max(id_secuencia) from  secuencias "
                Dim comm As IDbCommand = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery
                id_secuencia = CInt(Database.Item("DBCentral").GetScalarFromQuery(comm))



                ' The sequence is looked up by the text of Secuencias.EntregaOdenObservaciones, so
                ' running this again finds the row and inserts nothing.
                sqlQuery = "select Descripcion_secuencia from  secuencias where Descripcion_secuencia= '" & SolteVan.ComponentesDeServidor.Constantes.Secuencias.EntregaOdenObservaciones.ToString & "'"
                comm = Database.Item("DBCentral").NewCommand()
                comm.CommandText = sqlQuery

                ' A missing row is detected as a Nothing scalar. Only then are the insert and the
                ' counter update done.
                If Database.Item("DBCentral").GetScalarFromQuery(comm) Is Nothing Then

                    ' The values are inserted positionally, as id, description and a starting
                    ' count of 0. For example, with a max of 12 the inserted row is (13, name, 0).
                    sqlQuery = "insert into secuencias  values (" & id_secuencia + 1 & ",'" & SolteVan.ComponentesDeServidor.Constantes.Secuencias.EntregaOdenObservaciones.ToString & "',0)"
                    comm = Database.Item("DBCentral").NewCommand()
                    comm.CommandText = sqlQuery
                    Database.Item("DBCentral").ExecuteQuery(comm)

                    ' The row with id_secuencia=0 is kept pointing at the highest id now in use.
                    ' Following the example above, its cuenta_Actual becomes 13. This runs after
                    ' the insert, in the same Try.
                    sqlQuery = "update secuencias  set cuenta_Actual= " & id_secuencia + 1 & " where id_secuencia=0"
                    comm = Database.Item("DBCentral").NewCommand()
                    comm.CommandText = sqlQuery
                    Database.Item("DBCentral").ExecuteQuery(comm)

                End If

            Catch ex As Exception

            End Try

        Catch ex As LogSavedException

        Catch ex As Exception

        End Try

    End Sub

    Private Sub CreaTablaEntregasObservaciones()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try
            ' Id_Observacion alone is the primary key. If the table already exists, CREATE fails
            ' and the empty Catch leaves the existing table untouched.
            sqlQuery = " Create table Estructura_Documental_Observaciones (Id_Observacion Long NOT NULL  , Id_Expediente long not null  , Id_Documento byte not null  , Id_Estructura long not null  , Observacion1 memo    , Observacion2 memo    , Fecha_Alta datetime not null  , Fecha_revision datetime  , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_observacion) )"
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub

    Private Sub CreaTablaEntregasObservacionesMotivos()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try
            ' The key is (Id_Observacion, Id_Motivo), so one observation can hold several motivos,
            ' but never the same motivo twice.
            sqlQuery = " Create table Estructura_Documental_Observaciones_Motivos (Id_Observacion Long NOT NULL  , Id_Expediente long not null  , Id_Documento byte not null  , Id_Estructura long not null  , Id_Motivo byte not null  , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_observacion,Id_Motivo) )"
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub
    Private Sub InsertaColumnaExpedienteCodigoArchivo()
        Dim sqlQuery As String
        Dim comm As IDbCommand
        Try
            ' If Expediente_Codigo_Archivo already exists, the ALTER fails quietly. The column has
            ' the same varchar(50) size that Expediente_Codigo is given in this update.
            sqlQuery = "ALTER TABLE expedientes ADD  Expediente_Codigo_Archivo varchar(50) "
            comm = Database.Item("DBCentral").NewCommand()
            comm.CommandText = sqlQuery
            Database.Item("DBCentral").ExecuteQuery(comm)

        Catch ex As Exception
        Finally
            comm = Nothing
        End Try

    End Sub
      
End Class
