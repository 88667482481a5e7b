' Upgrade steps for the central logical database "DBCentral" and a check for newer client
' versions, written as part of the partial class Actualizaciones. Each database helper gets a
' command from Database.LogicalDBs("DBCentral"), creates a new command for every statement, and
' most of them swallow exceptions. A failing statement, such as creating a table or index that
' already exists, therefore ends that step quietly instead of stopping the caller. Sequence
' registration reads the highest id in secuencias, inserts the new sequence at that id plus one,
' and copies the same value into the counter of row 0. The version methods write the current
' version number and name to an XML file. They compare the local update id with the row returned
' by Util_EnviarRecibir and may start an updater executable and kill running application
' processes. Their errors are logged remotely and rethrown as LogSavedException, which callers
' catch to show a message without logging again.
Option Explicit On 

Imports System.IO
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Resources
Imports Gui.Forms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Imports SolteVan.EvlaRex.RegistroDocumental

Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.RegistroDocumental


Partial Public Class Actualizaciones

#Region " Array utilizados durante las actualizaciones "

#End Region

#Region " Metodos caducados desde la version0.0.9 "



#End Region

#Region " Funciones utilizadas en la actualización 0.0.9"

    ''' <summary>
    ''' Reports whether Tp_Ramas can be queried. bRet becomes True only when the count query runs
    ''' without throwing; any error, such as a missing table, leaves its default False.
    ''' </summary>
    Private Function CompruebaExisteTablaTpRamas() As Boolean

        Dim bRet As Boolean
        Dim oDbCommand As IDbCommand
        Try
            Dim sqlQuery As String
            sqlQuery = " Select count(Id_Rama) from Tp_Ramas where id_rama=0"
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
            oDbCommand.CommandText = sqlQuery
            ' The count itself is never read. Only whether ExecuteQuery throws decides the result.
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)
            bRet = True
        Catch ex As Exception

        Finally
            oDbCommand = Nothing
        End Try
        Return bRet

    End Function

    '---------------------------------------------------------------------------
    Private Sub InsertarSecuenciaTrabajoProfesionalAcciones()
        ' Registers the Trabajos_Profesionales_Acciones sequence only when no row in secuencias
        ' has that description. For example, with ids 0 to 7 the new row gets id 8 and counter 0,
        ' and then row 0's cuenta_Actual is set to 8.
        Try
            Dim oDbCommand As IDbCommand
            Dim IdSecuencia As Integer
            Dim sqlQuery As String
            Try
                sqlQuery = "select max(id_secuencia) from  secuencias "
                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                ' The scalar from max(id_secuencia) is converted implicitly to Integer before the
                ' new id is built from it.
                IdSecuencia = Database.LogicalDBs("DBCentral").GetScalarFromQuery(oDbCommand)
                sqlQuery = "select Descripcion_secuencia from  secuencias where Descripcion_secuencia= '" & SolteVan.ComponentesDeServidor.Constantes.Secuencias.Trabajos_Profesionales_Acciones.ToString & "'"
                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                ' Nothing means no row matched the description. When a row is found the table is
                ' left untouched, so running the step again adds no duplicate.
                If Database.LogicalDBs("DBCentral").GetScalarFromQuery(oDbCommand) Is Nothing Then
                    ' The insert lists no columns, so its three values (id, the enum name from
                    ' ToString, initial counter 0) depend on the table's column order.
                    sqlQuery = "insert into secuencias  values (" + (IdSecuencia + 1).ToString + ",'" + SolteVan.ComponentesDeServidor.Constantes.Secuencias.Trabajos_Profesionales_Acciones.ToString + "',0)"
                    oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                    oDbCommand.CommandText = sqlQuery
                    Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)
                    ' Row 0 receives the id just assigned. A later registration reads
                    ' max(id_secuencia) again and continues from there.
                    sqlQuery = "update secuencias  set cuenta_Actual= " + CInt(IdSecuencia + 1).ToString + " where id_secuencia=0"
                    oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                    oDbCommand.CommandText = sqlQuery
                    Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)
                End If
            Catch ex As Exception

            Finally

            End Try
        Finally

        End Try


    End Sub

    '---------------------------------------------------------------------------
    Private Sub InsertarSecuenciaFasesEstructuraDocumental()
        ' Same insert-if-absent logic as the previous method, for the
        ' Trabajos_Profesionales_Fases_Estructura_Documental sequence.
        Try
            Dim oDbCommand As IDbCommand
            Dim IdSecuencia As Integer
            Dim sqlQuery As String
            Try
                sqlQuery = "select max(id_secuencia) from  secuencias "
                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                IdSecuencia = Database.LogicalDBs("DBCentral").GetScalarFromQuery(oDbCommand)
                sqlQuery = "select Descripcion_secuencia from  secuencias where Descripcion_secuencia= '" & SolteVan.ComponentesDeServidor.Constantes.Secuencias.Trabajos_Profesionales_Fases_Estructura_Documental.ToString & "'"
                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                ' Each registration reads the maximum again. If max is 8 and both methods run one
                ' after the other, the first sequence gets 9, the second gets 10, and row 0 ends
                ' at 10.
                If Database.LogicalDBs("DBCentral").GetScalarFromQuery(oDbCommand) Is Nothing Then
                    sqlQuery = "insert into secuencias  values (" + (IdSecuencia + 1).ToString + ",'" + SolteVan.ComponentesDeServidor.Constantes.Secuencias.Trabajos_Profesionales_Fases_Estructura_Documental.ToString + "',0)"
                    oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                    oDbCommand.CommandText = sqlQuery
                    Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)
                    sqlQuery = "update secuencias  set cuenta_Actual= " + CInt(IdSecuencia + 1).ToString + " where id_secuencia=0"
                    oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                    oDbCommand.CommandText = sqlQuery
                    Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)
                End If
            Catch ex As Exception

            Finally

            End Try
        Finally

        End Try
    End Sub

    '---------------------------------------------------------------------------
    Private Sub InsertarIndiceEstructuraDocumental()

        Dim oDbCommand As IDbCommand
        ' Creates five non-unique indexes on Estados_Documentos, Documentos and
        ' Estructura_Documental. All five share one Try, so the first statement that throws, for
        ' example on an index that already exists, skips every index after it.
        Try
            Dim sqlQuery As String
            sqlQuery = "CREATE INDEX [Id_Objeto_Unico_workflow] on Estados_Documentos (Id_Objeto_Unico_workflow)"
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)


            sqlQuery = "CREATE INDEX [Id_Expediente] on Documentos (Id_expediente)"
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

            sqlQuery = "CREATE INDEX [Id_estructura_padre] on Estructura_Documental (Id_estructura_padre)"
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

            ' This index is on documentos (Id_Objeto_Unico_workflow) and has its own name,
            ' distinct from the Estados_Documentos index on the same column.
            sqlQuery = "CREATE INDEX [Id_Objeto_Unico_workflow_documento] on documentos (Id_Objeto_Unico_workflow)"
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

            sqlQuery = "CREATE INDEX [Id_expediente] on Estructura_Documental (Id_expediente)"
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)


        Catch ex As Exception
        Finally
            If Not oDbCommand Is Nothing Then oDbCommand.Dispose()
        End Try

    End Sub

    '---------------------------------------------------------------------------
    Private Sub InsertarColumnasFechaInicialFinalEnFuncionesDeColegiado()

        ' Adds Fecha_Inicial and Fecha_Final to Documentos_Colegiados_Funciones by rebuilding the
        ' table through a temporary copy.
        Dim oDbCommand As IDbCommand
        Try
            Dim sqlQuery As String
            Dim hayfechainicial As Integer
            Dim tablavacia As Boolean
            Try
                ' Probes for the new column. tablavacia is set only when this count throws, for
                ' instance because fecha_inicial does not exist yet. When the count succeeds,
                ' nothing below runs.
                hayfechainicial = Database.LogicalDBs("DBCentral").GetScalarFromQuery(Database.LogicalDBs("DBCentral").NewCommand("select  count(fecha_inicial) from Documentos_Colegiados_Funciones"))
            Catch ex As Exception
                tablavacia = True
            End Try
            If tablavacia Then
                ' The temporary table already has the new shape. Fecha_Inicial is part of the
                ' primary key, so the same expediente, document, colegiado and function can hold
                ' several rows with different start dates.
                sqlQuery = " CREATE TABLE Documentos_Colegiados_Funciones_Temp(  Id_Expediente Long NOT NULL, " & _
                           " Id_Documento byte NOT NULL, " & _
                           " Id_Colegiado int NOT NULL, " & _
                           " Id_Funcion byte NOT NULL, " & _
                           " Fecha_Inicial datetime NOT NULL, " & _
                           " Fecha_Final datetime NULL, " & _
                           " Ultima_Modificacion_Fecha datetime NOT NULL, " & _
                           " Ultima_Modificacion_Usuario varchar(50)  , " & _
                           " PRIMARY KEY (Id_Expediente,Id_Documento,Id_Colegiado,Id_Funcion,Fecha_Inicial)) "

                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

                ' Copies every existing row. Fecha_Inicial is stamped with Now, embedded as a
                ' quoted string in the current culture's format, and Fecha_Final is left null.
                sqlQuery = "insert into Documentos_Colegiados_Funciones_Temp " & _
                             "(Id_expediente,id_documento,id_colegiado,id_funcion,fecha_inicial,fecha_final,Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario) " & _
                             "select Id_expediente,id_documento,id_colegiado,id_funcion,'" & Now & "',null,Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario from Documentos_Colegiados_Funciones "
                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

                ' The original is dropped only after the copy succeeds. Any earlier exception
                ' jumps to the Catch and leaves the original table as it was.
                sqlQuery = "drop table Documentos_Colegiados_Funciones "
                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)


                ' Recreates the table under its original name with the same definition as the
                ' temporary table.
                sqlQuery = " CREATE TABLE Documentos_Colegiados_Funciones(  Id_Expediente Long NOT NULL, " & _
                           " Id_Documento byte NOT NULL, " & _
                           " Id_Colegiado int NOT NULL, " & _
                           " Id_Funcion byte NOT NULL, " & _
                           " Fecha_Inicial datetime NOT NULL, " & _
                           " Fecha_Final datetime NULL, " & _
                           " Ultima_Modificacion_Fecha datetime NOT NULL, " & _
                           " Ultima_Modificacion_Usuario varchar(50)  , " & _
                           " PRIMARY KEY (Id_Expediente,Id_Documento,Id_Colegiado,Id_Funcion,Fecha_Inicial)) "

                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

                ' Now is evaluated again here, so Fecha_Inicial gets a fresh timestamp instead of
                ' the value stored in the temporary table.
                sqlQuery = "insert into Documentos_Colegiados_Funciones " & _
                              "(Id_expediente,id_documento,id_colegiado,id_funcion,fecha_inicial,fecha_final,Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario) " & _
                              "select Id_expediente,id_documento,id_colegiado,id_funcion,'" & Now & "',null,Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario from Documentos_Colegiados_Funciones_Temp "
                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

                ' The temporary table is dropped last. If a statement between the drop of the
                ' original and this point fails, Documentos_Colegiados_Funciones_Temp still holds
                ' the rows.
                sqlQuery = "drop table Documentos_Colegiados_Funciones_Temp "
                oDbCommand = Database.LogicalDBs("DBCentral").NewCommand()
                oDbCommand.CommandText = sqlQuery
                Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

            End If
        Catch ex As Exception
        Finally
            oDbCommand = Nothing
        End Try
    End Sub


    '----------------------------------------------------------------------------------

    Private Sub CrearTablaDocumentosColegiadosSociedadesFunciones()
        ' Creates Documentos_Colegiados_Sociedades_Funciones. Its six-column key adds
        ' Id_Colegiado_Sociedad and Fecha_Inicial to the document and function columns. If the
        ' table already exists, the exception is swallowed and nothing changes.
        Dim oDbCommand As IDbCommand
        Try
            Dim sqlQuery As String

            sqlQuery = " CREATE TABLE Documentos_Colegiados_Sociedades_Funciones(  Id_Expediente Long NOT NULL, " & _
                       " Id_Documento byte NOT NULL, " & _
                       " Id_Colegiado_Sociedad int NOT NULL, " & _
                       " Id_Colegiado int NOT NULL, " & _
                       " Id_Funcion byte NOT NULL, " & _
                       " Fecha_Inicial datetime NOT NULL, " & _
                       " Fecha_Final datetime NULL, " & _
                       " Ultima_Modificacion_Fecha datetime NOT NULL, " & _
                       " Ultima_Modificacion_Usuario varchar(50)  , " & _
                       " PRIMARY KEY (Id_Expediente,Id_Documento,Id_Colegiado_Sociedad,Id_Colegiado,Id_Funcion,Fecha_Inicial)) "
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

        Catch ex As Exception
        Finally
            If Not oDbCommand Is Nothing Then oDbCommand.Dispose()
        End Try
    End Sub

    '----------------------------------------------------------------------------------
    Private Sub CrearTablaDocumentosProfesionales()
        ' Creates Documentos_Profesionales: one row per expediente, document and profesional,
        ' holding a real Porcentaje and byte Irpf and Firma values. Creation errors are swallowed.
        Dim oDbCommand As IDbCommand
        Try
            Dim sqlQuery As String

            sqlQuery = " CREATE TABLE Documentos_Profesionales(  Id_Expediente Long NOT NULL, " & _
                       " Id_Documento byte NOT NULL, " & _
                       " Id_Profesional Long NOT NULL, " & _
                       " Porcentaje real NOT NULL, " & _
                       " Irpf byte NOT NULL, " & _
                       " Firma byte NOT NULL, " & _
                       " Ultima_Modificacion_Fecha datetime NOT NULL, " & _
                       " Ultima_Modificacion_Usuario varchar(50)  , " & _
                       " PRIMARY KEY (Id_Expediente,Id_Documento,Id_Profesional)) "
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

        Catch ex As Exception
        Finally
            If Not oDbCommand Is Nothing Then oDbCommand.Dispose()
        End Try
    End Sub

    '----------------------------------------------------------------------------------

    Private Sub CrearTablaDocumentosProfesionalesFunciones()
        ' Creates Documentos_Profesionales_Funciones with the same date-ranged shape as the
        ' colegiado function table, keyed by Id_Profesional instead of a colegiado.
        Dim oDbCommand As IDbCommand
        Try
            Dim sqlQuery As String

            sqlQuery = " CREATE TABLE Documentos_Profesionales_Funciones( Id_Expediente Long NOT NULL, " & _
                       " Id_Documento byte NOT NULL, " & _
                       " Id_Profesional Long NOT NULL, " & _
                       " Id_Funcion byte NOT NULL, " & _
                       " Fecha_Inicial datetime NOT NULL, " & _
                       " Fecha_Final datetime NULL, " & _
                       " Ultima_Modificacion_Fecha datetime NOT NULL, " & _
                       " Ultima_Modificacion_Usuario varchar(50)  , " & _
                       " PRIMARY KEY (Id_Expediente,Id_Documento,Id_profesional,Id_Funcion,Fecha_Inicial)) "
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

        Catch ex As Exception
        Finally
            If Not oDbCommand Is Nothing Then oDbCommand.Dispose()
        End Try
    End Sub

    '----------------------------------------------------------------------------------

    Private Sub CrearTablaProfesionales()
        ' Creates Profesionales keyed by Id_Profesional. Here Colegio and Id_Colegiado are
        ' nullable varchar(50), whereas Id_Colegiado is an int in the function tables.
        Dim oDbCommand As IDbCommand
        Try
            Dim sqlQuery As String

            sqlQuery = " CREATE TABLE Profesionales( Id_Profesional Long NOT NULL, " & _
                       " Id_Tipo_Profesional byte NOT NULL, " & _
                       " Colegio varchar(50) NULL, " & _
                       " Id_Colegiado varchar(50)   NULL, " & _
                       " Ultima_Modificacion_Fecha datetime NOT NULL, " & _
                       " Ultima_Modificacion_Usuario varchar(50)  , " & _
                       " PRIMARY KEY (Id_Profesional)) "
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)

        Catch ex As Exception
        Finally
            If Not oDbCommand Is Nothing Then oDbCommand.Dispose()
        End Try
    End Sub

    '----------------------------------------------------------------------------------

    Private Sub MigrarFuncionesColegiadosEnDocumentosPendientes()
        ' Selects colegiado function rows together with documents whose fecha_visado is null and
        ' whose envio_completo is 0.
        Dim oDbCommand As IDbCommand
        Dim dsDocumentosFuncionesColegiadosPendientes As New DataSet
        Try
            Dim sqlQuery As String

            sqlQuery = " select * from documentos_colegiados_funciones, documentos where fecha_visado is null and envio_completo=0"

            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand
            oDbCommand.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)
        Catch ex As Exception
        Finally
            If Not oDbCommand Is Nothing Then oDbCommand.Dispose()
        End Try
    End Sub


    '----------------------------------------------------------------------------------

    Private Function DameConfiguracionTorneRaRecienInstalado() As Integer
        ' Returns recien_instalado for configuration row 1, converted implicitly to Integer. Any
        ' exception returns 0, so callers cannot tell a read error from a stored 0.
        Try
            Dim oDbCommand As IDbCommand
            Dim sSqlQuery As String
            sSqlQuery = " select recien_instalado from configuracion where id_configuracion=1 "
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand(sSqlQuery)
            DameConfiguracionTorneRaRecienInstalado = Database.LogicalDBs("DBCentral").GetScalarFromQuery(oDbCommand)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    '----------------------------------------------------------------------------------

    Private Function ActualizaConfiguracionTorneRaRecienInstalado() As Integer
        ' The update has no WHERE clause, so it clears recien_instalado on every configuration
        ' row. It returns whatever ExecuteQuery returns, or the Integer default 0 when an
        ' exception is swallowed.
        Try
            Dim oDbCommand As IDbCommand
            Dim sSqlQuery As String
            sSqlQuery = "update configuracion set recien_instalado=0 "
            oDbCommand = Database.LogicalDBs("DBCentral").NewCommand(sSqlQuery)
            ActualizaConfiguracionTorneRaRecienInstalado = Database.LogicalDBs("DBCentral").ExecuteQuery(oDbCommand)
        Catch ex As Exception
        End Try
    End Function


    '----------------------------------------------------------------------------------------
    ' ACTUALIZACION 20: Version-0.0.9

    Public Sub Actualizacion_20()

        ' A LogSavedException shows the localized update error and stops there. Any other
        ' exception is logged remotely and rethrown as LogSavedException for the caller.
        Try


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    '======================================================
    Private Sub ModificaXmlVersionActual(ByVal sVersionActual As String, ByVal sNombreVersionActual As String)
        ' Writes the given version number and name to the XML file at m_sFileConfigVersionActual
        ' as a one-row dataset.
        Dim oDSVersion As DataSet
        Dim sqlQuery As String
        Dim oxmlDoc As Xml.XmlDocument
        Dim dbCommandRead As IDbCommand
        Try

            oxmlDoc = New Xml.XmlDocument

            oDSVersion = New DataSet

            ' sVersionActual is concatenated without quotes, so it must be numeric text. The name
            ' goes through QueryLiteral.FromString. Selecting two literals yields one row in table
            ' TorneRa_VersionActual.
            sqlQuery = " Select " & sVersionActual & " as Numero," & Database.LogicalDBs("DBCentral").QueryLiteral.FromString(sNombreVersionActual) & " as Nombre"
            dbCommandRead = Database.LogicalDBs("DBCentral").NewCommand
            dbCommandRead.CommandText = sqlQuery
            Database.LogicalDBs("DBCentral").GetDataSetFromQuery(dbCommandRead, oDSVersion, "TorneRa_VersionActual")

            ' The XML carries both data and schema, and Save overwrites any existing file at that
            ' path.
            oxmlDoc.LoadXml(XmlUtils.GetXmlDataAndSchemaFromDataset(oDSVersion))
            oxmlDoc.Save(m_sFileConfigVersionActual)

        Catch ex As LogSavedException
            ' A LogSavedException here is only shown with the default error text and is not
            ' rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCommandRead = Nothing
            oDSVersion = Nothing
            oxmlDoc = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' ComprobarVersionActualizacion returns these values as text. For example,
    ''' VersionNuevaEncontrada becomes "1" through CInt and the implicit conversion to String.
    ''' </summary>
    Public Enum ResultadoComprobarVersion
        ErrorComprobandoNuevaVersion = -1
        VersionNuevaNoEncontrada = 0
        VersionNuevaEncontrada = 1
    End Enum

    ''' <summary>
    ''' Compares the newest update returned by Util_EnviarRecibir with sIdActualizacion. It may
    ''' close the splash form, start the updater and end the application.
    ''' </summary>
    Private Function ComprobarVersionActualizacion(ByVal sIdActualizacion As String, ByRef frmSplash As FormSplash) As String
        Dim sErrorVersionActualizada As String
        Dim dtAct As DataTable
        Try
            ' Defaults to "0", so an empty result, an older server version or a declined optional
            ' update all return "0".
            sErrorVersionActualizada = CInt(ResultadoComprobarVersion.VersionNuevaNoEncontrada)
            dtAct = Util_EnviarRecibir.CompruebaVersionActualizacion(False)

            If dtAct.Rows.Count > 0 Then
                ' Both sides go through CShort. For example, server version 21 against local "20"
                ' counts as newer. A value above 32767 overflows and is logged and rethrown as
                ' LogSavedException.
                If CShort(dtAct.Rows(0)("version")) > CShort(sIdActualizacion) Then
                    Dim sMessage As String
                    ' A value of 1 forces the update and 2 offers it. Any other value changes
                    ' nothing and leaves the result "0".
                    Select Case dtAct.Rows(0)("ObligarActualizacionInicioAplicacion")
                        Case 1
                            ' A message is picked only for Spanish or Galician. For other
                            ' languages sMessage stays Nothing, which VB compares equal to "", so
                            ' no message box is shown below.
                            If ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Spanish Then
                                sMessage = dtAct.Rows(0)("MensajeActualizacionEspanhol")
                            ElseIf ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Galician Then
                                sMessage = dtAct.Rows(0)("MensajeActualizacionGallego")
                            End If
                            sErrorVersionActualizada = CInt(ResultadoComprobarVersion.VersionNuevaEncontrada)
                            If Not frmSplash Is Nothing Then
                                ' The splash form is hidden and closed before any dialog appears,
                                ' so it is not left on screen while the message or updater runs.
                                frmSplash.Visible = False
                                frmSplash.Close()
                            End If
                            If Not sMessage = "" Then
                                WinMsgForm.ShowMsg(sMessage)
                            End If
                            ' DoEvents lets pending window messages, such as the splash closing,
                            ' be processed before the updater starts.
                            System.Windows.Forms.Application.DoEvents()
                            IOUtils.StartFile("ObtenerFicherosUltimaVersion.exe")
                            ' Salir kills every process named SolteVan.TorneRa.Aplicacion. If the
                            ' running process has that name, the Return below is never reached.
                            Salir()
                        Case 2
                            If ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Spanish Then
                                sMessage = dtAct.Rows(0)("MensajeActualizacionOpcionalEspanhol")
                            ElseIf ResourcesPool.ActualLanguage = Generic.Resources.LanguagesClass.Languages.Galician Then
                                sMessage = dtAct.Rows(0)("MensajeActualizacionOpcionalGallego")
                            End If

                            If Not frmSplash Is Nothing Then
                                frmSplash.Visible = False
                                frmSplash.Close()
                            End If

                            ' Only OK starts the updater. Cancel leaves the result "0" and the
                            ' application carries on.
                            If WinMsgForm.ShowQuestion(sMessage, MessageBoxButtons.OKCancel) = DialogResult.OK Then

                                sErrorVersionActualizada = CInt(ResultadoComprobarVersion.VersionNuevaEncontrada)
                                System.Windows.Forms.Application.DoEvents()
                                IOUtils.StartFile("ObtenerFicherosUltimaVersion.exe")
                                Salir()
                            End If
                    End Select

                End If
            End If
        Catch ex As LogSavedException
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
        Return sErrorVersionActualizada
    End Function

    ''' <summary>
    ''' Kills all processes with the application's name and ignores failures to enumerate or kill
    ''' them.
    ''' </summary>
    Private Sub Salir()
        Dim poFormMainProcess() As Process
        Dim i As Integer
        Try
            Try
                ' When no process matches, an empty array is returned and the loop runs zero
                ' times.
                poFormMainProcess = Process.GetProcessesByName("SolteVan.TorneRa.Aplicacion")
                For i = 0 To poFormMainProcess.GetLength(0) - 1
                    ' Each kill has its own Try, so one process that cannot be killed does not
                    ' stop the others.
                    Try
                        poFormMainProcess(i).Kill()
                    Catch ExptKill As Exception
                    End Try
                Next
            Catch Expt As Exception
            End Try
        Catch ex As LogSavedException
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Sets (bAttrValue True) or clears (False) one attribute flag on a file, leaving its other
    ''' attribute bits unchanged.
    ''' </summary>
    Private Sub ChangeFileAttribute(ByVal sFilePath As String, ByVal oAttribute As IO.FileAttributes, ByVal bAttrValue As Boolean)
        Dim oFileAttributes As IO.FileAttributes
        Try


            oFileAttributes = IO.File.GetAttributes(sFilePath)

            If bAttrValue Then
                If CBool(Not (oFileAttributes And oAttribute)) Then
                    ' ORs the flag into the current attributes. For example, Archive (32) with
                    ' ReadOnly (1) gives 33.
                    IO.File.SetAttributes(sFilePath, (CInt(oFileAttributes) Or oAttribute))
                End If
            Else
                ' True only when the flag is currently present, so SetAttributes is called only
                ' when there is something to clear.
                If CBool(oFileAttributes And oAttribute) Then
                    ' Masks the flag out. For example, 33 And Not 1 gives 32, which clears
                    ' ReadOnly and keeps Archive.
                    IO.File.SetAttributes(sFilePath, (CInt(oFileAttributes) And Not oAttribute))
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a missing file, is passed to the caller rather than swallowed.
            Throw ex
        End Try

    End Sub


#End Region

End Class
