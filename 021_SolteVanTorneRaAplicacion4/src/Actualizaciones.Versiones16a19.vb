' Upgrades the central database ("DBCentral") through versions 16 to 19. Each public
' Actualizacion_N runs a fixed list of steps in order, and most steps build one DDL or DML string,
' run it on a fresh command and swallow any exception, so a database that already has the table or
' column simply moves on to the next step. The public methods share one error pattern: a
' LogSavedException shows a localized message and ends the method normally, while any other
' exception is written to the remote log and replaced by a new LogSavedException for the caller.
' Some schema steps depend on earlier ones, for example the column ALTER in version 17 targets a
' table created in version 16.
Option Strict Off
Option Explicit On


Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports System.IO
Imports System.Text
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Databases
Imports Generic.Resources
Imports Gui.Forms


Partial Public Class Actualizaciones

    ''' <summary>
    ''' Version 16 step. It registers a sequence, creates six document tables, adds four price and
    ''' difficulty columns to Honorarios and defaults one attribute. Every call except the attribute
    ''' update swallows its own errors, so in practice only that last call can reach these Catch
    ''' blocks.
    ''' </summary>
    Public Sub Actualizacion_16()

        Try

            Call InsertarSecuenciaSuperficiesSupervisionTecnica()
            Call CreaTabla_Documentos_Tipo_Obra()
            Call CreaTabla_Documentos_Tipos_Modificaciones()
            Call CreaTabla_Documentos_Documentacion_Parcial_Visada()
            Call CreaTabla_Documentos_Elementos_Singulares()
            Call CreaTabla_Documentos_Reformas_Parciales()
            Call CreaTabla_Superficies_Supervision_Tecnica()

            Call InsertarColumnasPrecioDificultadEnHonorarios()

            ' This call has its own Catch blocks. A non-log error inside it is logged there and
            ' comes back here as a LogSavedException, so the user sees the message once and
            ' nothing is logged twice.
            Call ActualizarAtributoAvisarRetenerDocumentosObsoletos()

        Catch pEx As Generic.Log.LogSavedException
            ' The message is shown but nothing is rethrown, so the caller of Actualizacion_16 sees
            ' a normal return.
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            ' The caller is told the error is already logged. The new exception does not carry the
            ' original one as an inner exception.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Adds a row to secuencias for the supervision-surfaces sequence unless a row with that
    ''' description already exists. The new id is max(id_secuencia)+1 and its counter starts at 0,
    ''' and the row with id_secuencia=0 then gets cuenta_Actual set to that new id. Example: max 41
    ''' inserts (42, name, 0) and sets row 0's cuenta_Actual to 42.
    ''' </summary>
    Private Sub InsertarSecuenciaSuperficiesSupervisionTecnica()

        Try

            Try

                Dim SQL As String

                SQL = "select max(id_secuencia) from  secuencias "
                Dim mCommand As IDbCommand = Database.Item("DBCentral").NewCommand
                mCommand.CommandText = SQL

                'recuperamos el id maximo
                Dim lngID_Max As Integer
                ' The scalar is converted implicitly under Option Strict Off. If it cannot be
                ' converted to Integer, the exception ends the step silently through the inner
                ' Catch.
                lngID_Max = Database.Item("DBCentral").GetScalarFromQuery(mCommand)

                ' Existence is tested by description text, the string form of the Secuencias
                ' member. The same string is inserted below, so a rerun finds the row and inserts
                ' nothing.
                SQL = "select Descripcion_secuencia from  secuencias where Descripcion_secuencia= '" & Secuencias.secuenciasSuperficiesSupervicionTecnica.ToString & "'"

                mCommand = Database.Item("DBCentral").NewCommand
                mCommand.CommandText = SQL

                'recuperamos el id de la secuencia
                Dim query As Object
                query = Database.Item("DBCentral").GetScalarFromQuery(mCommand)


                'si no existe , la insertamos
                If query Is Nothing Then

                    ' The insert gives no column list, so it relies on the table's column order
                    ' being id, description, counter.
                    SQL = "insert into secuencias  values (" & lngID_Max + 1 & ",'" & Secuencias.secuenciasSuperficiesSupervicionTecnica.ToString & "',0)"

                    mCommand = Database.Item("DBCentral").NewCommand
                    mCommand.CommandText = SQL
                    Database.Item("DBCentral").ExecuteQuery(mCommand)

                    ' The update runs only after the insert succeeded. A failed insert jumps to
                    ' the Catch and leaves row 0 untouched.
                    SQL = "update secuencias  set cuenta_Actual= " & lngID_Max + 1 & " where id_secuencia=0"

                    mCommand = Database.Item("DBCentral").NewCommand
                    mCommand.CommandText = SQL
                    Database.Item("DBCentral").ExecuteQuery(mCommand)

                End If

            Catch ex As Exception
                'si no existe salta al catch
            End Try

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Adds Precio, Precio_Final, Dificultad and Dificultad_Final as nullable doubles, in that
    ''' order. All four run in one Try, so the first ALTER that fails, for example because the
    ''' column exists, stops the ones after it.
    ''' </summary>
    Private Sub InsertarColumnasPrecioDificultadEnHonorarios()

        Dim SQL As String

        Dim mCommand As IDbCommand

        Try

            SQL = "ALTER TABLE Honorarios ADD  Precio double null"

            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            SQL = "ALTER TABLE Honorarios ADD  Precio_Final double null"

            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            SQL = "ALTER TABLE Honorarios ADD  Dificultad double null"

            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            SQL = "ALTER TABLE Honorarios ADD  Dificultad_Final double null"

            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            ' Only the command held when the Try exits is disposed. The Nothing check covers a
            ' failure before the first NewCommand.
            If Not mCommand Is Nothing Then mCommand.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Creates one row per (Id_Expediente, Id_Documento) holding byte flags for the kind of work.
    ''' Only the two key columns are NOT NULL. If the table already exists, the CREATE fails and the
    ''' step ends silently.
    ''' </summary>
    Private Sub CreaTabla_Documentos_Tipo_Obra()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = " Create table Documentos_Tipo_Obra " &
                  "(Id_Expediente Long NOT NULL  , " &
                  "Id_Documento byte not null  , " &
                  "Edificacion byte  null  , " &
                  "Obra_Nueva byte  null  , " &
                  "Reforma_Completa byte  null  , " &
                  "Reforma_Parcial byte  null  , " &
                  "Demolicion_Parcial byte null  , " &
                  "Cambio_Uso byte null  , " &
                  "Ultima_Modificacion_Fecha datetime , " &
                  "Ultima_Modificacion_Usuario varchar (50)  , " &
                  "PRIMARY KEY (Id_Expediente,Id_Documento) )"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            ' Setting the variable to Nothing only drops the reference; the command is not
            ' disposed here.
            mCommand = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same key as Documentos_Tipo_Obra. Nuevo_Documento and Modificaciones are NOT NULL here, so
    ''' any insert must supply them as well as the key.
    ''' </summary>
    Private Sub CreaTabla_Documentos_Tipos_Modificaciones()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = " Create table Documentos_Tipos_Modificaciones " &
                  "(Id_Expediente Long NOT NULL  , " &
                  "Id_Documento byte not null  , " &
                  "Nuevo_Documento byte not null  , " &
                  "Modificaciones byte  not null  , " &
                  "Afectan_Edificacion byte  null  , " &
                  "No_Afectan_Edificacion byte  null  , " &
                  "Documentacion_Adicional byte  null  , " &
                  "Sustancial byte  null  , " &
                  "Ultima_Modificacion_Fecha datetime , " &
                  "Ultima_Modificacion_Usuario varchar (50)  , " &
                  "PRIMARY KEY (Id_Expediente,Id_Documento)) "
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' One row per partial-reform id within a document, each with a required Valor. The three-part
    ''' key stops the same reform id from appearing twice for a document.
    ''' </summary>
    Private Sub CreaTabla_Documentos_Reformas_Parciales()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = " Create table Documentos_Reformas_Parciales " &
                  "(Id_Expediente Long NOT NULL  , " &
                  "Id_Documento byte not null  , " &
                  "Id_Reforma_Parcial byte not null  , " &
                  "Valor byte not null  , " &
                  "Ultima_Modificacion_Fecha datetime , " &
                  "Ultima_Modificacion_Usuario varchar (50)  , " &
                  "PRIMARY KEY (Id_Expediente,Id_Documento,Id_Reforma_Parcial)) "
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same layout as the partial-reforms table: one Valor per (expediente, document,
    ''' partial-documentation id).
    ''' </summary>
    Private Sub CreaTabla_Documentos_Documentacion_Parcial_Visada()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = " Create table Documentos_Documentacion_Parcial_Visada " &
                  "(Id_Expediente Long NOT NULL  , " &
                  "Id_Documento byte not null  , " &
                  "Id_Documentacion_Parcial byte not null  , " &
                  "Valor byte not null  , " &
                  "Ultima_Modificacion_Fecha datetime , " &
                  "Ultima_Modificacion_Usuario varchar (50)  , " &
                  "PRIMARY KEY (Id_Expediente,Id_Documento,Id_Documentacion_Parcial) )"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same layout again, keyed by (expediente, document, singular-element id), with Valor
    ''' required.
    ''' </summary>
    Private Sub CreaTabla_Documentos_Elementos_Singulares()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = " Create table Documentos_Elementos_Singulares " &
                  "(Id_Expediente Long NOT NULL  , " &
                  "Id_Documento byte not null  , " &
                  "Id_Elemento_Singular byte not null  , " &
                  "Valor byte not null  , " &
                  "Ultima_Modificacion_Fecha datetime , " &
                  "Ultima_Modificacion_Usuario varchar (50)  , " &
                  "PRIMARY KEY (Id_Expediente,Id_Documento,Id_Elemento_Singular) )"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other document tables, this one is keyed by Id_Superficie alone. Several surface
    ''' rows can therefore share an expediente and document, and the caller must supply a distinct
    ''' Id_Superficie for each row. Fecha_Eliminacion is the only nullable date besides the audit
    ''' column.
    ''' </summary>
    Private Sub CreaTabla_Superficies_Supervision_Tecnica()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = " Create table Documentos_Superficies_Supervision_Tecnica " &
                  "(Id_Superficie Long  NOT NULL, " &
                  "Id_Expediente Long NOT NULL  , " &
                  "Id_Documento byte not null  , " &
                  "Id_Fila_Transformacion byte not null  , " &
                  "Id_Tipo_Planta byte not null  , " &
                  "Nivel varchar (50) null , " &
                  "Es_Reforma byte not null , " &
                  "Numero_Plantas Long NOT NULL  , " &
                  "Id_Uso byte not null  , " &
                  "Superficie double not null  , " &
                  "Fecha_Eliminacion datetime null , " &
                  "Ultima_Modificacion_Fecha datetime , " &
                  "Ultima_Modificacion_Usuario varchar (50)  , " &
                  "PRIMARY KEY (Id_Superficie) )"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

    End Sub

    Private Sub ActualizarAtributoAvisarRetenerDocumentosObsoletos()

        ' The default "0" is written only when the attribute reads back as empty, so a value
        ' already set on this database survives a rerun.
        Try

            'Atributos de tipo Logico (boolean) 0-false, -1 o çue sea true
            If SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("AvisarRetenerDocumentosObsoletos") = "" Then SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("AvisarRetenerDocumentosObsoletos", "0")

        Catch pEx As Generic.Log.LogSavedException
            ' Here the message is shown and the method returns. Actualizacion_16 therefore
            ' finishes normally after this step.
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reports whether documentos_tipos_modificaciones can be queried: True if ExecuteQuery runs
    ''' without error, False on any exception. The count itself is never read, and a missing table
    ''' and any other failure both give False.
    ''' </summary>
    Private Function CompruebaExisteTablaDocumentosModificaciones() As Boolean

        Dim SQL As String
        Dim bln As Boolean
        Dim mCommand As IDbCommand

        Try

            SQL = " Select count(id_expediente) from documentos_tipos_modificaciones where id_Expediente=0"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)
            bln = True

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

        Return bln

    End Function

#Region "METODOS para ACTUALIZACIÓN DE DATOS"

    ''' <summary>
    ''' Version 17 step. It adds a flag column to the surfaces table, creates the partial-reform
    ''' installations table and adds a column to Instancias_Firmas. Each call swallows its own
    ''' errors.
    ''' </summary>
    Public Sub Actualizacion_17()

        Try

            ' This ALTER targets Documentos_Superficies_Supervision_Tecnica, created in version
            ' 16. If that table is missing, the failure is swallowed and the column is not added.
            Call InsertarColumnasEs_Sup_No_Requiere_Normativa_EnSuperficiesSupervisionTecnica()
            Call CreaTabla_Documentos_Reformas_Parciales_Instalaciones()
            Call InsertarColumnaIdElementoFirmadoSubirParaFirmaRemotaEnInstanciasFirmas()

        Catch pEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Adds the nullable byte column Es_Sup_No_Requiere_Rev_Normativa. If the column is already
    ''' there, the ALTER fails and the step ends silently.
    ''' </summary>
    Private Sub InsertarColumnasEs_Sup_No_Requiere_Normativa_EnSuperficiesSupervisionTecnica()

        Dim SQL As String
        Dim mCommand As IDbCommand

        Try

            SQL = "ALTER TABLE Documentos_Superficies_Supervision_Tecnica ADD  Es_Sup_No_Requiere_Rev_Normativa byte null"

            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            If Not mCommand Is Nothing Then mCommand.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Public, unlike the other column steps, and with the same swallow-on-error behaviour. The
    ''' column name matches a column of Instancias_Nuevas_Firmas created in version 18.
    ''' </summary>
    Public Sub InsertarColumnaIdElementoFirmadoSubirParaFirmaRemotaEnInstanciasFirmas()

        Dim SQL As String
        Dim mCommand As IDbCommand

        Try

            SQL = "ALTER TABLE Instancias_Firmas ADD Id_Elemento_Firmado_Forzar_Envio byte null"

            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            If Not mCommand Is Nothing Then mCommand.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Extends the partial-reforms layout by one level. Each (expediente, document, partial reform)
    ''' can hold several installation ids, each with its own required Valor.
    ''' </summary>
    Private Sub CreaTabla_Documentos_Reformas_Parciales_Instalaciones()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = " Create table Documentos_Reformas_Parciales_Instalaciones " &
                  "(Id_Expediente Long NOT NULL  , " &
                  "Id_Documento byte not null  , " &
                  "Id_Reforma_Parcial byte not null  , " &
                  "Id_Reforma_Parcial_Instalacion byte not null  , " &
                  "Valor byte not null  , " &
                  "Ultima_Modificacion_Fecha datetime , " &
                  "Ultima_Modificacion_Usuario varchar (50)  , " &
                  "PRIMARY KEY (Id_Expediente,Id_Documento,Id_Reforma_Parcial,Id_Reforma_Parcial_Instalacion)) "
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same existence test as for the modifications table, aimed at
    ''' documentos_reformas_parciales_instalaciones. The result is True only when the query runs.
    ''' </summary>
    Private Function CompruebaExisteTablaReformasParcialesInstalaciones() As Boolean

        Dim SQL As String
        Dim bln As Boolean
        Dim mCommand As IDbCommand

        Try

            SQL = " Select count(id_expediente) from documentos_reformas_parciales_instalaciones where id_Expediente=0"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)
            bln = True

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

        Return bln

    End Function

    ''' <summary>
    ''' Tests for the sin_basico_visado column in baremacion. Naming a missing column or a missing
    ''' table both make the query fail, so both return False.
    ''' </summary>
    Private Function CompruebaExisteCampoSinBasicoVisadoEnBaremacion() As Boolean

        Dim SQL As String
        Dim bln As Boolean
        Dim mCommand As IDbCommand

        Try

            SQL = " Select count(sin_basico_visado) from baremacion where id_Expediente=0"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)
            bln = True

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

        Return bln

    End Function

#End Region

    ''' <summary>
    ''' Version 18 step. Its only work is creating Instancias_Nuevas_Firmas; an existing table is
    ''' tolerated silently.
    ''' </summary>
    Public Sub Actualizacion_18()

        Try

            Call CreaTabla_Nuevas_instancias_Firmas()

        Catch pEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The key is (Id_Elemento_Firmado, Id_Entidad, Fecha_Firma), so the same entity can sign the
    ''' same element more than once as long as Fecha_Firma differs. Fecha_Final and the archive-name
    ''' fields are nullable.
    ''' </summary>
    Private Sub CreaTabla_Nuevas_instancias_Firmas()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = " Create table Instancias_Nuevas_Firmas " &
                  "(Id_Elemento_Firmado Long NOT NULL  , " &
                  "Numero_Serie varchar(50) not null  , " &
                  "Fecha_Firma datetime not null  , " &
                  "Id_Entidad Long not null  , " &
                  "Id_Entidad_Certificadora Long not null  , " &
                  "Nif_En_Archivo varchar(50)  null  , " &
                  "Nombre_En_Archivo varchar(250)  null  , " &
                  "NombreCa_En_Archivo varchar(50) null  , " &
                  "Id_Elemento_Firmado_Forzar_Envio byte null  , " &
                  "Fecha_Final datetime  null  , " &
                  "Firma_Certificacion byte  null  , " &
                  "Ultima_Modificacion_Fecha datetime , " &
                  "Ultima_Modificacion_Usuario varchar (50)  , " &
                  "PRIMARY KEY (Id_Elemento_Firmado,Id_Entidad,Fecha_Firma)) "
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Version 19 step. It sets attribute defaults, registers sequences, creates the trace and
    ''' professionals tables, runs a data migration, removes a DLL from the startup folder and
    ''' finally deletes bank-related rows. An exception that escapes any call skips every later
    ''' call.
    ''' </summary>
    Public Sub Actualizacion_19()

        Dim objCertificadoTORTAFEN As CertificadoTORTAFEN

        Try

            Call ActualizarAtributoMostrarPantallaIncorporacionArchivos()

            Call InsertarSecuenciaTrabajoProfesionalAcciones()
            Call InsertarSecuenciaFasesEstructuraDocumental()
            Call InsertarColumnaFirmaInstalacionEnArqAutorizados()

            objCertificadoTORTAFEN = New CertificadoTORTAFEN

            Call CreaTablaTrazabilidad_Tp_Trabajos_Profesionales_Expedientes()
            Call CreaTablaTrazabilidad_Tp_Trabajos_Profesionales()
            Call CreaTablaTrazabilidad_Tp_Ramas()
            Call CreaTablaTrazabilidad_Tp_Ramas_Documentos()
            Call CreaTablaTrazabilidad_Tp_Versiones()
            Call CreaTablaTrazabilidad_Tp_Versiones_Estructura_Documental()
            Call CreaTablaTrazabilidad_Tp_Acciones_Estructura_Documental()
            Call CreaTablaTrazabilidad_Tp_Fases()
            Call CreaTablaTrazabilidad_Tp_Fases_Estructura_Documental()
            Call CreaColumnasTrazaEnEstructuraDocumental()
            Call InsertarColumnaIdTipoTrazaDocumento()
            Call InsertarColumnasTiposModificaciones()
            ' This table was already created in version 18. On a database that has it, the CREATE
            ' fails inside the helper and is ignored, so the call only adds the table where
            ' version 18 did not.
            Call CreaTabla_Nuevas_instancias_Firmas()
            Call InsertarIndiceEstructuraDocumental()
            Call InsertarCamposTipoResetVersionProcedenciaEnDocumento()

            Call CrearTablaDocumentosColegiadosSociedadesFunciones()
            Call CreaTablaDatosDomiciliosGeoreferencias()
            Call CrearTablaProfesionales()
            Call CrearTablaDocumentosProfesionales()
            Call CrearTablaDocumentosProfesionalesFunciones()

            Call InsertarColumnasFechaInicialFinalEnFuncionesDeColegiado()

            ' Set only when empty. The value is passed as the number 1, not a string, and Option
            ' Strict Off allows the implicit conversion.
            If SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MapeoCertTokenTortafenToStoreWindows") = "" Then SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("MapeoCertTokenTortafenToStoreWindows", 1)

            ' Runs after the table and column steps above, within the same Try.
            Call MigrarFuncionesDeColegiadosArquitectosEnDocumentosPendientes()

            ' para poder no mantener transparente el sello cuando se inserte en el plano
            If SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("SelloBackground") = "" Then SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("SelloBackground", 1)

            ' Application.StartupPath has no trailing separator, hence the leading backslash.
            ' File.Delete throws if the file cannot be removed. That exception is logged and
            ' rethrown, and BorrarBancos is then skipped.
            If File.Exists(Application.StartupPath + "\mfc42u.dll") Then File.Delete(Application.StartupPath + "\mfc42u.dll")

            ' Runs last, so it executes only if every earlier step returned or swallowed its own
            ' error.
            Call BorrarBancos()

        Catch pEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Deletes bank offices, banks, organismos of types 8 and 7, entities whose observaciones or
    ''' nif match fixed texts, and one fixed telephone link and telephone. All deletes share one
    ''' Try, so the first failing DELETE silently skips the rest, and a rerun finds fewer or no
    ''' rows.
    ''' </summary>
    Private Sub BorrarBancos()

        Dim mCommand As IDbCommand

        Try

            Dim SQL As String
            SQL = "delete  from datos_entidades_bancos_oficinas "
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)


            SQL = "delete  from datos_entidades_bancos "
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            SQL = "delete  from datos_entidades_organismos where id_tipo_organismo=8"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            SQL = "delete  from datos_entidades_organismos where id_tipo_organismo=7"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            ' The observaciones filters are exact equality, not LIKE, so only rows whose value is
            ' exactly 'banco' or 'oficina banco' are removed.
            SQL = "delete  from datos_entidades_entidades where observaciones='banco'"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            SQL = "delete  from datos_entidades_entidades where observaciones='oficina banco'"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)


            ' Again exact equality: only a nif equal to 'oficina' is removed here. Nifs such as
            ' 'oficina0443' need the explicit list further down.
            SQL = "delete  from datos_entidades_entidades where nif='oficina'"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            ' The link row for entity 86393 is removed first, then the telephone row 10177 itself.
            SQL = "delete  from datos_entidades_entidades_telefonos where id_entidad=86393"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            SQL = "delete  from datos_entidades_telefonos where id_telefono=10177"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

            ' Removes three specific entities by their nif values in one statement.
            SQL = "delete  from datos_entidades_entidades where nif='oficina0443' or nif='oficina3011' or nif='G3724419'"
            mCommand = Database.Item("DBCentral").NewCommand
            mCommand.CommandText = SQL
            Database.Item("DBCentral").ExecuteQuery(mCommand)

        Catch ex As Exception
            'si no existe salta al catch
        Finally
            mCommand = Nothing
        End Try

    End Sub

End Class
