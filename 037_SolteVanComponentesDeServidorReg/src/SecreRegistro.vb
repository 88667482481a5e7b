' Serves a document register's entries and type tables from the central database to remote
' callers. It reads entries, numbers and inserts new ones, records revisions, steps to
' neighbouring entries and revisions, stamps a file through a web service, and loads and saves the
' administration screens' type tables with their Spanish and Galician names. Every database call
' goes through Database.Item("DBCentral") with a command built by ConsultasRegistro, or by
' Consultas for the delegation code, and the class keeps no state between calls. Failures follow
' one pattern: an exception that is already a LogSavedException passes through unchanged, and any
' other is written to the log file and replaced by a fresh LogSavedException, so callers see only
' that something was logged.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports Generic

Imports SolteVan
Imports SolteVan.Utilidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesEnLineaDeTexto
Imports SolteVan.ComponentesDeServidor.SecurityJob

Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Language
Imports Generic.Language.JobLanguage
Imports Generic.Databases
Imports Generic.Articles
Imports Generic.Xml

Imports Generic.Service.DataSetHandler
Imports Generic.Service.ServicesDataSet

''' <summary>
''' Inherits MarshalByRefObject so that a caller in another application domain holds a proxy, and
''' every method runs where the object was created, next to the database. Nothing is cached between
''' calls.
''' </summary>
Public Class SecreRegistro
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Public widths of the parts of a register code. CompruebaRegistroAnterior and
    ''' CompruebaRegistroPosterior split a code after four characters, which is the same count as
    ''' this constant.
    ''' </summary>
    Public Const DIGITOS_DELANO_EN_REG_CODIGO As Integer = 4
    ''' <summary>
    ''' Matches the "000000" format that GuardarNuevoRegistro gives the counter, so counters up to
    ''' 999999 always take six digits.
    ''' </summary>
    Public Const DIGITOS_CONTADOR_EN_REG_CODIGO As Integer = 6

    ''' <summary>
    ''' Also used as the DataTable name inside the returned DataSets, so callers find the rows under
    ''' this name.
    ''' </summary>
    Private Const TABLA_REGISTRO As String = "SECRE_Registro"
    Private Const TABLA_GRUPOS As String = "TIPOS_SECRE_Registro_Grupos"
    Private Const TABLA_GRUPOS_IDIOMAS As String = "Tipos_SECRE_Registro_Grupos_Idiomas"
    ''' <summary>
    ''' Name of the DataTable that DametablaEntradaSalida fills. The query itself comes from
    ''' ConsultasRegistro.
    ''' </summary>
    Private Const TABLA_GRUPOS_ENTRADASALIDA As String = "TIPOS_SECRE_Registro_Grupos_ES"
    Private Const TABLA_DOCUMENTOS As String = "TIPOS_SECRE_Documentos"
    Private Const TABLA_REMITENTES_DESTINOS As String = "TIPOS_SECRE_Remitentes_Destinos"
    Private Const TABLA_DEPARTAMENTOS As String = "TIPOS_SECRE_Empleados_Departamentos"

    ''' <summary>Columns of the type screens' tables (the first column is the id).</summary>
    Private Const CAMPO_DESCRIPCION_TIPO As String = "Descripcion"
    Private Const CAMPO_ENTRADA_SALIDA As String = "Entrada_Salida"
    Private Const CAMPO_NOMBRE_CASTELLANO As String = "Nombre_Castellano"
    Private Const CAMPO_NOMBRE_GALLEGO As String = "Nombre_Gallego"
    Private Const CAMPO_FECHA_INICIAL As String = "Fecha_Inicial"
    Private Const CAMPO_FECHA_FINAL As String = "Fecha_Final"

    Private Const CAMPO_DELEGACION As String = "Id_Delegacion"
    Private Const CAMPO_FECHA As String = "Fecha"
    Private Const CAMPO_REVISION As String = "Revision"
    Private Const CAMPO_PROCEDENCIA_DESTINO As String = "Procedencia_Destino"
    Private Const CAMPO_REMITENTE_DESTINATARIO As String = "Remitente_Destinatario"
    Private Const CAMPO_EXTRACTO As String = "Extracto"
    Private Const CAMPO_CONTESTA As String = "Contesta"
    Private Const CAMPO_ES_ULTIMA_REVISION As String = "EsUltimaRevision"
    Private Const CAMPO_REMITENTE_DESTINATARIO_INTERNO As String = "Remitente_Destinatario_Interno"
    Private Const CAMPO_USUARIO As String = "Ultima_Modificacion_Usuario"

    ''' <summary>
    ''' DataTable names that DameTablaIdiomas chooses between. The Spanish table is used only for
    ''' language 1, and every other language id gets the Galician table.
    ''' </summary>
    Private Const TABLA_CASTELLANO As String = "Recursos_Castellano"
    Private Const TABLA_GALLEGO As String = "Recursos_Gallego"

    ''' <summary>
    ''' Language ids passed to the language queries and commands. They are compared against the
    ''' iIdioma argument in DameTablaIdiomas.
    ''' </summary>
    Private Enum Languages
        Spanish = 1
        Gallician = 2
    End Enum

    Private Enum Columnas_Grupos
        Id_Grupo
        Descripcion
        Entrada_Salida
        Fecha_Inicial
        Fecha_Final
    End Enum

    Private Enum Columnas_Grupos_idiomas
        Id
        Id_Idioma
        Nombre
    End Enum

    Private Enum Columnas_Tabla_Cliente_Grupos
        Id_Grupo
        Descripcion
        Entrada_Salida
        Nombre_Castellano
        Nombre_Gallego
        Fecha_Inicial
        Fecha_Final
    End Enum


    ''' <summary>
    ''' Parameterless and empty, because each method builds and disposes its own commands and
    ''' DataSets.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads the type table sNombreTabla joined with its names in language iIdioma. The join column
    ''' and language are handed to ConsultasRegistro, which builds the query.
    ''' </summary>
    Public Function DameTablaTiposconIdioma(ByVal sNombreTabla As String, _
                                            ByVal sNombreColumnaJoin As String, _
                                            ByVal iIdioma As Integer) As DataTable
        Dim dbCmd As IDbCommand
        Dim ds As DataSet

        Try
            ds = New DataSet

            dbCmd = ConsultasRegistro.dbCmdSelectTablaEnIdioma(sNombreTabla, _
                                                    sNombreColumnaJoin, _
                                                    iIdioma)
            ' The results land in ds under sNombreTabla, so the same name must be used to read
            ' them back on the next line.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, _
                                    ds, _
                                    sNombreTabla)

            ' Returns a copy so that the table stays usable after the Finally block disposes ds.
            Return ds.Tables(sNombreTabla).Copy
        Catch ex As Log.LogSavedException
            ' Already logged further down, so it is rethrown without being logged a second time.
            Throw ex

        Catch ex As Exception
            ' Any other failure is logged here and then turned into a LogSavedException. The
            ' caller therefore gets no original message, only the signal that the error is in the
            ' log.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Both objects are checked against Nothing because an exception may occur before dbCmd
            ' or ds is assigned.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads the entry with id iIdRegistro into the SECRE_Registro table. Unless Constantes.TORNERA
    ''' is set, it also adds a DocumentacionNumero column filled from the two configured
    ''' documentation folders.
    ''' </summary>
    Public Function DameDatosEntradaRegistro(ByVal iIdRegistro As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim ds As DataSet
        Dim sRutaDel As String
        Dim sRutaAl As String
        Dim sIdGrupo As String
        Dim sCodigo As String
        Try

            ds = New DataSet

            dbCmd = ConsultasRegistro.dbCmdSelectSECRERegistro(iIdRegistro)

            ' The query result goes into ds as SECRE_Registro, and the block below reads its first
            ' row.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, _
                                    ds, _
                                    TABLA_REGISTRO)

            ' This inner Try keeps a failure in the documentation lookup from failing the whole
            ' read. The error is logged and the entry is returned anyway.
            Try
                ' When TORNERA is set, the DocumentacionNumero column is not added at
                ' all, so callers must allow for it being absent.
                If Not Constantes.TORNERA Then
                    'PATH Documentación Digitalizada
                    Dim pathSERVER As New Entidad
                    ' Rows(0) assumes the query returned a row. If it returned none, the index
                    ' error is caught by the inner Catch, and the column exists but no row carries
                    ' it.
                    ds.Tables(TABLA_REGISTRO).Columns.Add("DocumentacionNumero", Type.GetType("System.String"))
                    ' Set to "0" before anything else can fail, so an error in the path lookup
                    ' below still leaves a value in the column.
                    ds.Tables(TABLA_REGISTRO).Rows(0)("DocumentacionNumero") = "0"
                    sCodigo = ds.Tables(TABLA_REGISTRO).Rows(0)("codigo_registro")
                    sIdGrupo = ds.Tables(TABLA_REGISTRO).Rows(0)("id_registro_grupo")

                    ' Each path is the configured root, then the group id, then the register code
                    ' as folders. For example, group 3 with code XY09000042 gives
                    ' <root>\3\XY09000042.
                    sRutaDel = pathSERVER.GetPathConfig("DocumentacionRegistro") & "\" & sIdGrupo & "\" & sCodigo
                    sRutaAl = pathSERVER.GetPathConfig("DocumentacionAlmacenRegistro") & "\" & sIdGrupo & "\" & sCodigo

                    ' The value returned for the two folders replaces the provisional "0".
                    ds.Tables(TABLA_REGISTRO).Rows(0)("DocumentacionNumero") = pathSERVER.GetDocumentacionNumeroFicheros(sRutaDel, sRutaAl)
                End If
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
            End Try

            ' The Finally block still runs after this Return.
            Return ds

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Stores a new revision of an existing entry as a new row, then calls the revision update for
    ''' the same code, group, delegation and revision. It returns the newly drawn id, not the one
    ''' that was passed in.
    ''' </summary>
    Public Function ActualizarEntradaDeRegistro(ByVal iIdRegistro As Integer, _
                                                ByVal sNumeroRegistro As String, _
                                                ByVal NumeroRevision As Int32, _
                                                ByVal Id_Registro_Grupo As Integer, _
                                                ByVal Id_Departamento As Generic.ServiceComponents.Number, _
                                                ByVal Id_Documento As Generic.ServiceComponents.Number, _
                                                ByVal Fecha As Date, _
                                                ByVal Procedencia_Destino As String, _
                                                ByVal remitente_Destinatario As String, _
                                                ByVal Extracto As String, _
                                                ByVal Empleado As String, _
                                                ByVal EsUltimaRevision As String, _
                                                ByVal Remitente_Destinatario_Interno As String, _
                                                ByVal iIdDelegacion As Integer, _
                                                ByVal sUsuario As String) As Integer

        Dim dbCmd As IDbCommand
        Dim drDA As DataRow

        Try
            ' The iIdRegistro argument is replaced by the next value of sequence 72, so the
            ' inserted row always gets a fresh id.
            iIdRegistro = Database.Item("DBCentral").Sequences.GetNextSequence(72)

            ' The date is sent as text in the short date pattern of the current culture.
            dbCmd = ConsultasRegistro.dbCmdInsertSECRE_Registro(iIdRegistro, _
                                                        sNumeroRegistro, _
                                                        Id_Registro_Grupo, _
                                                        Id_Departamento, _
                                                        Id_Documento, _
                                                        iIdDelegacion, _
                                                        Fecha.ToShortDateString(), _
                                                        NumeroRevision, _
                                                        Procedencia_Destino, _
                                                        remitente_Destinatario, _
                                                        Extracto, _
                                                        Empleado, _
                                                        EsUltimaRevision, _
                                                        Remitente_Destinatario_Interno, _
                                                        sUsuario)
            ' The insert command is disposed here because dbCmd is reassigned next. The Finally
            ' block disposes only the second command.
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
            dbCmd.Dispose()

            'Marcado de la Revisión del Registro:
            '   Hay que poner a False todas las revisiones anteriores de ese registro
            dbCmd = ConsultasRegistro.dbCmdUpdateSECRERegistroRevision(sNumeroRegistro, _
                                                        Id_Registro_Grupo, _
                                                        iIdDelegacion, _
                                                        NumeroRevision)
            ' Runs only after the insert has succeeded. If the insert throws, no earlier revision
            ' is touched.
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
        ' Reached only when both commands succeeded, because every failure path throws.
        Return iIdRegistro
    End Function

    ''' <summary>
    ''' Creates a new entry and generates its register code: the delegation code, then the two-digit
    ''' year of Fecha, then the next counter for that delegation, group and date. It returns the id
    ''' drawn from sequence 72.
    ''' </summary>
    Public Function GuardarNuevoRegistro(ByVal NumeroRevision As Int32, _
                                        ByVal Id_Registro_Grupo As Integer, _
                                        ByVal Id_Departamento As Generic.ServiceComponents.Number, _
                                        ByVal Id_Documento As Generic.ServiceComponents.Number, _
                                        ByVal Id_Delegacion As Integer, _
                                        ByVal Fecha As Date, _
                                        ByVal Revision As Integer, _
                                        ByVal Procedencia_Destino As String, _
                                        ByVal remitente_Destinatario As String, _
                                        ByVal Extracto As String, _
                                        ByVal Empleado As String, _
                                        ByVal EsUltimaRevision As String, _
                                        ByVal Remitente_Destinatario_Interno As String, _
                                        ByVal sUsuario As String) As Integer
        Dim dbComando As IDbCommand
        Dim sCodigo_Registro As String
        Dim iNumeroRegistro As Integer
        Dim iid_Registro As Integer
        Dim dbComando2 As IDbCommand
        Dim drDA As DataRow
        Dim dbComando3 As IDbCommand

        Try

            'Obtener maximo numero de registro

            dbComando2 = ConsultasRegistro.dbCmdSelectSiguienteNumRegistro(Id_Delegacion, Id_Registro_Grupo, Fecha)

            ' The scalar is taken as the highest counter already used, and the new entry takes the
            ' value one above it.
            iNumeroRegistro = Database.Item("DBCentral").GetScalarFromQuery(dbComando2)

            '****BUG: 5157 - Si la delegación es Lugo, Código de Registro que antecede a la clave de Grupo, será "LU"
            dbComando3 = Consultas.dbCmdSelectCodigoDelegacion(Id_Delegacion)

            ' The delegation's code opens the register code, so entries of different delegations
            ' get different prefixes.
            Dim sCodigoDelegacion As String = Database.Item("DBCentral").GetScalarFromQuery(dbComando3)

            ' Worked example: delegation code XY, a Fecha whose two-digit year is 09, and a
            ' current highest counter of 41 give "XY" & "09" & "000042" = XY09000042. Past 999999
            ' the format keeps every digit, so 1000000 makes the code one character longer.
            sCodigo_Registro = sCodigoDelegacion & Fecha.ToString("yy") & (iNumeroRegistro + 1).ToString("000000")


            ' The id is drawn only after the code has been built, so a failure in either lookup
            ' above uses up no sequence value.
            iid_Registro = Database.Item("DBCentral").Sequences.GetNextSequence(72)

            ' The row is inserted with the Revision argument as its revision.
            dbComando = ConsultasRegistro.dbCmdInsertSECRE_Registro(iid_Registro, _
                                                        sCodigo_Registro, _
                                                        Id_Registro_Grupo, _
                                                        Id_Departamento, _
                                                        Id_Documento, _
                                                        Id_Delegacion, _
                                                        Fecha.ToShortDateString(), _
                                                        Revision, _
                                                        Procedencia_Destino, _
                                                        remitente_Destinatario, _
                                                        Extracto, _
                                                        Empleado, _
                                                        EsUltimaRevision, _
                                                        Remitente_Destinatario_Interno, _
                                                        sUsuario)
            Database.Item("DBCentral").ExecuteQuery(dbComando)
            ' The Finally block still disposes all three commands after this Return.
            Return iid_Registro
        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Each command is checked separately, because the failure may have happened before the
            ' later ones were assigned.
            If Not dbComando Is Nothing Then
                dbComando.Dispose()
            End If
            If Not dbComando2 Is Nothing Then
                dbComando2.Dispose()
            End If
            If Not dbComando3 Is Nothing Then
                dbComando3.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the register groups table as loaded by dbCmdSelectTIPOS_SECRE_Registro_Grupos, named
    ''' TIPOS_SECRE_Registro_Grupos_ES.
    ''' </summary>
    Public Function DametablaEntradaSalida() As DataTable
        Dim dbCmd As IDbCommand
        Dim ds As DataSet
        Try
            ds = New DataSet
            dbCmd = ConsultasRegistro.dbCmdSelectTIPOS_SECRE_Registro_Grupos()

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, _
                                    ds, _
                                    TABLA_GRUPOS_ENTRADASALIDA)

            ' A copy, so it outlives ds, which is disposed and cleared in Finally.
            Return ds.Tables(TABLA_GRUPOS_ENTRADASALIDA).Copy

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing

            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the employees query result as a table named by the caller. The name only labels the
    ''' table and does not change the query.
    ''' </summary>
    Public Function DameEmpleados(ByVal sNombreTabla As String) As DataTable
        Dim dbCmd As IDbCommand
        Dim ds As DataSet
        Try
            ds = New DataSet
            dbCmd = ConsultasRegistro.dbCmdSelectEmpleados()

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, _
                                    ds, _
                                    sNombreTabla)

            Return ds.Tables(sNombreTabla).Copy

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing

            End If
        End Try
    End Function

    ''' <summary>
    ''' Finds the entry before the one with code RegistroCodigo in group iIdGrupo. It returns that
    ''' entry's id, or -1 when there is none.
    ''' </summary>
    Public Function CompruebaRegistroAnterior(ByVal RegistroCodigo As String, _
                                             ByVal iIdGrupo As Integer) As Integer
        Try
            Dim ds As DataSet
            Dim dbComando As IDbCommand
            Dim NumerodeRegistro As Integer
            Dim Identificador As Integer
            Dim Serie As String

            ds = New DataSet
            ' The first four characters are the series and the rest is the counter. For example,
            ' XY09000042 gives the series XY09 and the counter 42.
            Serie = RegistroCodigo.Substring(0, 4)
            ' The counter text is converted implicitly to Integer, so leading zeros drop. A code
            ' shorter than four characters, or a non-numeric rest, throws, and the error is logged
            ' and surfaces as a LogSavedException.
            NumerodeRegistro = RegistroCodigo.Substring(4)

            ' The last argument gives the direction: -1 asks for the previous entry, and
            ' CompruebaRegistroPosterior passes 1 for the next one.
            dbComando = ConsultasRegistro.dbCmdSelectNextPreviousRegistro(NumerodeRegistro, Serie, iIdGrupo, -1)

            Database.Item("DBCentral").GetDataSetFromQuery(dbComando, ds, "Registro")

            ' Both "no row" and "a NULL id" mean that no neighbour exists, and both give -1.
            If ds.Tables("Registro").Rows.Count > 0 Then
                If ds.Tables("Registro").Rows(0)("id_registro") Is System.DBNull.Value Then
                    Identificador = -1
                Else
                    Identificador = ds.Tables("Registro").Rows(0)("id_Registro")
                End If

            Else
                Identificador = -1

            End If

            Return Identificador

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Mirror of CompruebaRegistroAnterior with direction 1. It returns the id of the following
    ''' entry in the same series and group, or -1.
    ''' </summary>
    Public Function CompruebaRegistroPosterior(ByVal RegistroCodigo As String, _
                                            ByVal iIdGrupo As Integer) As Integer
        Try
            Dim ds As DataSet
            Dim dbComando As IDbCommand
            Dim Serie As String
            Dim NumerodeRegistro As Integer
            Dim Identificador As Integer

            ds = New DataSet
            ' The code is split the same way as in CompruebaRegistroAnterior, so the same example
            ' XY09000042 gives XY09 and 42.
            Serie = RegistroCodigo.Substring(0, 4)
            NumerodeRegistro = RegistroCodigo.Substring(4)

            dbComando = ConsultasRegistro.dbCmdSelectNextPreviousRegistro(NumerodeRegistro, Serie, iIdGrupo, 1)

            Database.Item("DBCentral").GetDataSetFromQuery(dbComando, ds, "Registro")

            If ds.Tables("Registro").Rows.Count > 0 Then
                If ds.Tables("Registro").Rows(0)("id_registro") Is System.DBNull.Value Then
                    Identificador = -1
                Else
                    Identificador = ds.Tables("Registro").Rows(0)("id_Registro")
                End If

            Else
                Identificador = -1

            End If

            Return Identificador

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Finds the previous revision of the entry with code RegistroCodigo in the given group and
    ''' delegation. It returns its id, or -1 when there is none.
    ''' </summary>
    Public Function CompruebaRegistroRevisionAnterior(ByVal RegistroCodigo As String, _
                                            ByVal iIdGrupo As Integer, _
                                            ByVal iIdDelegacion As Byte, _
                                           ByVal iRevision As Byte) As Integer
        Try
            Dim ds As DataSet
            Dim dbComando As IDbCommand
            Dim Identificador As Integer

            ds = New DataSet


            ' Unlike the entry lookups, the whole code is passed and is not split. The -1 asks for
            ' the previous revision.
            dbComando = ConsultasRegistro.dbCmdSelectNextPreviousRevisionRegistro(RegistroCodigo, iIdGrupo, -1, iIdDelegacion, iRevision)

            Database.Item("DBCentral").GetDataSetFromQuery(dbComando, ds, "Registro")

            ' The outcome is -1 when no row comes back or the row's id is NULL. Otherwise it is
            ' that row's id.
            If ds.Tables("Registro").Rows.Count > 0 Then
                If ds.Tables("Registro").Rows(0)("id_registro") Is System.DBNull.Value Then
                    Identificador = -1
                Else
                    Identificador = ds.Tables("Registro").Rows(0)("id_Registro")
                End If

            Else
                Identificador = -1

            End If

            Return Identificador

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Mirror of CompruebaRegistroRevisionAnterior with direction 1. It returns the id of the next
    ''' revision of the same entry, or -1.
    ''' </summary>
    Public Function CompruebaRegistroRevisionPosterior(ByVal RegistroCodigo As String, _
                                           ByVal iIdGrupo As Integer, _
                                           ByVal iIdDelegacion As Byte, _
                                          ByVal iRevision As Byte) As Integer
        Try
            Dim ds As DataSet
            Dim dbComando As IDbCommand
            Dim Serie As String
            Dim NumerodeRegistro As Integer
            Dim Identificador As Integer

            ds = New DataSet
            Serie = RegistroCodigo.Substring(0, 2)
            NumerodeRegistro = RegistroCodigo.Substring(2)

            ' The whole code goes to the query together with the direction 1, the delegation and
            ' the revision.
            dbComando = ConsultasRegistro.dbCmdSelectNextPreviousRevisionRegistro(RegistroCodigo, iIdGrupo, 1, iIdDelegacion, iRevision)

            Database.Item("DBCentral").GetDataSetFromQuery(dbComando, ds, "Registro")

            ' The outcome follows the same rule as the other lookups: no row or a NULL id gives
            ' -1.
            If ds.Tables("Registro").Rows.Count > 0 Then
                If ds.Tables("Registro").Rows(0)("id_registro") Is System.DBNull.Value Then
                    Identificador = -1
                Else
                    Identificador = ds.Tables("Registro").Rows(0)("id_Registro")
                End If

            Else
                Identificador = -1

            End If

            Return Identificador

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Asks the stamping web service to stamp the file at sRutaArchivo with the text sTexto, the
    ''' date dtFecha and the stamp iIdSello. It has no declared return type, so it returns Nothing.
    ''' </summary>
    Public Function SellarArchivo(ByVal sRutaArchivo As String, _
                                    ByVal sTexto As String, _
                                    ByVal dtFecha As Date, _
                                    ByVal iIdSello As Byte)
        Dim bPasswordSecre As Boolean
        Dim bFirma As Boolean
        Dim sfechaSello As String
        Dim sitio As SolteVan.ComponentesDeServidor.RegistroDocumental.TortafenWsEstampadorRexistro.Service

        Try

            If Configuration.ConfigurationSettings.AppSettings.Get("EstampaDocumentacionRegistro") = 1 Then bPasswordSecre = True
            If Configuration.ConfigurationSettings.AppSettings.Get("FirmaDocumentacionRegistro") = 1 Then bFirma = True
            ' The date goes to the service as text in the current culture's short date pattern.
            sfechaSello = dtFecha.ToShortDateString()

            sitio = New TortafenWsEstampadorRexistro.Service
            ' The call is made through a new proxy each time. A failure in the service or the
            ' transport is logged and surfaces as a LogSavedException.
            sitio.FirmarArchivo(sRutaArchivo, "", sTexto, sfechaSello, True, True, False, True, iIdSello, True)

        Catch ex As Log.LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#Region "Tablas de tipos del registro (pantallas de administración)"

    ''' <summary>
    ''' Register groups, withdrawn ones included, keyed on Id_Registro_Grupo (the screen finds rows by key).
    ''' </summary>
    Public Function DameTablaGrupos() As DataTable
        Return DameTablaAdministracion(ConsultasRegistro.dbCmdSelectAdministracion_Tipos_SECRE_Registro_Grupos(), TABLA_GRUPOS)
    End Function

    ''' <summary>
    ''' The groups' names in language iIdioma, in a table named Recursos_Castellano (1) or Recursos_Gallego (2).
    ''' </summary>
    Public Function DameTablaGruposIdiomas(ByVal iIdioma As Integer) As DataTable
        ' The language table's name depends on iIdioma, as DameTablaIdiomas decides.
        Return DameTablaIdiomas(ConsultasRegistro.dbCmdSelectTipos_Secre_Registro_Grupos_Idiomas(iIdioma), iIdioma)
    End Function

    ''' <summary>
    ''' Senders and recipients keyed on their first column, for the administration screen.
    ''' </summary>
    Public Function DameTablaRemitentesDestinos() As DataTable
        Return DameTablaAdministracion(ConsultasRegistro.dbCmdSelectAdministracion_tipos_secre_remitentes_destinos(), TABLA_REMITENTES_DESTINOS)
    End Function

    ''' <summary>
    ''' Senders and recipients' names in one language, in Recursos_Castellano or Recursos_Gallego.
    ''' </summary>
    Public Function DameTablaRemitentesDestinosIdiomas(ByVal iIdioma As Integer) As DataTable
        Return DameTablaIdiomas(ConsultasRegistro.dbCmdSelecttipos_secre_remitentes_destinos_Idiomas(iIdioma), iIdioma)
    End Function

    ''' <summary>
    ''' Document types keyed on their first column, for the administration screen.
    ''' </summary>
    Public Function DameTablaDocumentos() As DataTable
        Return DameTablaAdministracion(ConsultasRegistro.dbCmdSelectAdministracion_tipos_secre_documentos(), TABLA_DOCUMENTOS)
    End Function

    ''' <summary>
    ''' Document types' names in one language, in Recursos_Castellano or Recursos_Gallego.
    ''' </summary>
    Public Function DameTablaDocumentosIdiomas(ByVal iIdioma As Integer) As DataTable
        Return DameTablaIdiomas(ConsultasRegistro.dbCmdSelecttipos_secre_documentos_Idiomas(iIdioma), iIdioma)
    End Function

    ''' <summary>
    ''' Departments keyed on their first column, for the administration screen.
    ''' </summary>
    Public Function DameTabladepartamentos() As DataTable
        Return DameTablaAdministracion(ConsultasRegistro.dbCmdSelectAdministracion_tipos_secre_empleados_departamentos(), TABLA_DEPARTAMENTOS)
    End Function

    ''' <summary>
    ''' Departments' names in one language, in Recursos_Castellano or Recursos_Gallego.
    ''' </summary>
    Public Function DameTabladepartamentosIdiomas(ByVal iIdioma As Integer) As DataTable
        Return DameTablaIdiomas(ConsultasRegistro.dbCmdSelecttipos_secre_empleados_departamentos_Idiomas(iIdioma), iIdioma)
    End Function

    ''' <summary>
    ''' Saves the groups' screen table (Id, Descripcion, Entrada_Salida, the two names, Fecha_Inicial, Fecha_Final):
    ''' added rows are inserted with their names, changed rows updated, deleted rows removed with their names.
    ''' </summary>
    Public Sub SalvarTiposGrupos(ByVal dTable As DataTable, ByVal sUsuario As String)
        Dim dRow As DataRow
        Try
            ' Only Added, Modified and Deleted rows are written, and Unchanged rows are skipped.
            ' Each command runs on its own, so a failure stops the loop and leaves the earlier
            ' rows already written.
            For Each dRow In dTable.Rows
                Select Case dRow.RowState
                    Case DataRowState.Added
                        ' The group row is inserted before its two name rows, so each name row
                        ' follows the row it belongs to.
                        Ejecutar(ConsultasRegistro.dbCmdInsertGrupo(dRow(0), dRow(CAMPO_DESCRIPCION_TIPO), dRow(CAMPO_ENTRADA_SALIDA), dRow(CAMPO_FECHA_INICIAL), dRow(CAMPO_FECHA_FINAL), sUsuario))
                        ' A DBNull name cell is sent as an empty string through Nombre.
                        Ejecutar(ConsultasRegistro.dbCmdInsertGrupoIdioma(dRow(0), Languages.Spanish, Nombre(dRow, CAMPO_NOMBRE_CASTELLANO), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdInsertGrupoIdioma(dRow(0), Languages.Gallician, Nombre(dRow, CAMPO_NOMBRE_GALLEGO), sUsuario))
                    Case DataRowState.Modified
                        ' Both names are rewritten on every modification, even if only one column
                        ' changed.
                        Ejecutar(ConsultasRegistro.dbCmdUpdateGrupo(dRow(0), dRow(CAMPO_DESCRIPCION_TIPO), dRow(CAMPO_ENTRADA_SALIDA), dRow(CAMPO_FECHA_INICIAL), dRow(CAMPO_FECHA_FINAL), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdUpdateGrupoIdioma(dRow(0), Languages.Spanish, Nombre(dRow, CAMPO_NOMBRE_CASTELLANO), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdUpdateGrupoIdioma(dRow(0), Languages.Gallician, Nombre(dRow, CAMPO_NOMBRE_GALLEGO), sUsuario))
                    Case DataRowState.Deleted
                        ' A deleted row's current values can't be read, so the id comes from the
                        ' Original version. The name rows go first and the group row last, in the
                        ' reverse of the insert order.
                        Ejecutar(ConsultasRegistro.dbCmdDeleteGrupoIdioma(dRow(0, DataRowVersion.Original), Languages.Spanish))
                        Ejecutar(ConsultasRegistro.dbCmdDeleteGrupoIdioma(dRow(0, DataRowVersion.Original), Languages.Gallician))
                        Ejecutar(ConsultasRegistro.dbCmdDeleteGrupo(dRow(0, DataRowVersion.Original)))
                End Select
            Next
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>Saves the senders and recipients' screen table as SalvarTiposGrupos does the groups'.</summary>
    Public Sub SalvarTiposRemitentesDestinos(ByVal dTable As DataTable, ByVal sUsuario As String)
        Dim dRow As DataRow
        Try
            For Each dRow In dTable.Rows
                Select Case dRow.RowState
                    Case DataRowState.Added
                        ' Same order as the groups: the main row first, then the Spanish and
                        ' Galician names. These tables have no Entrada_Salida column.
                        Ejecutar(ConsultasRegistro.dbCmdInsertRemitentesDestinatarios(dRow(0), dRow(CAMPO_DESCRIPCION_TIPO), dRow(CAMPO_FECHA_INICIAL), dRow(CAMPO_FECHA_FINAL), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdInsertRemitentesDestinatariosIdioma(dRow(0), Languages.Spanish, Nombre(dRow, CAMPO_NOMBRE_CASTELLANO), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdInsertRemitentesDestinatariosIdioma(dRow(0), Languages.Gallician, Nombre(dRow, CAMPO_NOMBRE_GALLEGO), sUsuario))
                    Case DataRowState.Modified
                        Ejecutar(ConsultasRegistro.dbCmdUpdateRemitentesDestinatarios(dRow(0), dRow(CAMPO_DESCRIPCION_TIPO), dRow(CAMPO_FECHA_INICIAL), dRow(CAMPO_FECHA_FINAL), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdUpdateRemitentesDestinatariosIdioma(dRow(0), Languages.Spanish, Nombre(dRow, CAMPO_NOMBRE_CASTELLANO), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdUpdateRemitentesDestinatariosIdioma(dRow(0), Languages.Gallician, Nombre(dRow, CAMPO_NOMBRE_GALLEGO), sUsuario))
                    Case DataRowState.Deleted
                        ' The id is read from the Original version because the row is deleted. The
                        ' names are removed before the main row.
                        Ejecutar(ConsultasRegistro.dbCmdDeleteRemitentesDestinatariosIdioma(dRow(0, DataRowVersion.Original), Languages.Spanish))
                        Ejecutar(ConsultasRegistro.dbCmdDeleteRemitentesDestinatariosIdioma(dRow(0, DataRowVersion.Original), Languages.Gallician))
                        Ejecutar(ConsultasRegistro.dbCmdDeleteRemitentesDestinatarios(dRow(0, DataRowVersion.Original)))
                End Select
            Next
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>Saves the document types' screen table as SalvarTiposGrupos does the groups'.</summary>
    Public Sub SalvarTiposDocumentos(ByVal dTable As DataTable, ByVal sUsuario As String)
        Dim dRow As DataRow
        Try
            For Each dRow In dTable.Rows
                Select Case dRow.RowState
                    Case DataRowState.Added
                        ' The document type row is inserted first, then its two names, with empty
                        ' cells sent as empty strings.
                        Ejecutar(ConsultasRegistro.dbCmdInsertSecreDocumento(dRow(0), dRow(CAMPO_DESCRIPCION_TIPO), dRow(CAMPO_FECHA_INICIAL), dRow(CAMPO_FECHA_FINAL), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdInsertSecreDocumentoIdioma(dRow(0), Languages.Spanish, Nombre(dRow, CAMPO_NOMBRE_CASTELLANO), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdInsertSecreDocumentoIdioma(dRow(0), Languages.Gallician, Nombre(dRow, CAMPO_NOMBRE_GALLEGO), sUsuario))
                    Case DataRowState.Modified
                        Ejecutar(ConsultasRegistro.dbCmdUpdateSecreDocumento(dRow(0), dRow(CAMPO_DESCRIPCION_TIPO), dRow(CAMPO_FECHA_INICIAL), dRow(CAMPO_FECHA_FINAL), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdUpdateSecreDocumentoIdioma(dRow(0), Languages.Spanish, Nombre(dRow, CAMPO_NOMBRE_CASTELLANO), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdUpdateSecreDocumentoIdioma(dRow(0), Languages.Gallician, Nombre(dRow, CAMPO_NOMBRE_GALLEGO), sUsuario))
                    Case DataRowState.Deleted
                        ' The id comes from the Original version of the deleted row. The names are
                        ' removed first, then the document type.
                        Ejecutar(ConsultasRegistro.dbCmdDeleteSecreDocumentoIdioma(dRow(0, DataRowVersion.Original), Languages.Spanish))
                        Ejecutar(ConsultasRegistro.dbCmdDeleteSecreDocumentoIdioma(dRow(0, DataRowVersion.Original), Languages.Gallician))
                        Ejecutar(ConsultasRegistro.dbCmdDeleteSecreDocumento(dRow(0, DataRowVersion.Original)))
                End Select
            Next
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>Saves the departments' screen table as SalvarTiposGrupos does the groups'.</summary>
    Public Sub SalvarTiposdepartamentos(ByVal dTable As DataTable, ByVal sUsuario As String)
        Dim dRow As DataRow
        Try
            For Each dRow In dTable.Rows
                Select Case dRow.RowState
                    Case DataRowState.Added
                        ' The department row is inserted first, then its Spanish and Galician
                        ' names.
                        Ejecutar(ConsultasRegistro.dbCmdInsertSecreDepartamento(dRow(0), dRow(CAMPO_DESCRIPCION_TIPO), dRow(CAMPO_FECHA_INICIAL), dRow(CAMPO_FECHA_FINAL), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdInsertSecreDepartamentoIdioma(dRow(0), Languages.Spanish, Nombre(dRow, CAMPO_NOMBRE_CASTELLANO), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdInsertSecreDepartamentoIdioma(dRow(0), Languages.Gallician, Nombre(dRow, CAMPO_NOMBRE_GALLEGO), sUsuario))
                    Case DataRowState.Modified
                        Ejecutar(ConsultasRegistro.dbCmdUpdateSecreDepartamento(dRow(0), dRow(CAMPO_DESCRIPCION_TIPO), dRow(CAMPO_FECHA_INICIAL), dRow(CAMPO_FECHA_FINAL), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdUpdateSecreDepartamentoIdioma(dRow(0), Languages.Spanish, Nombre(dRow, CAMPO_NOMBRE_CASTELLANO), sUsuario))
                        Ejecutar(ConsultasRegistro.dbCmdUpdateSecreDepartamentoIdioma(dRow(0), Languages.Gallician, Nombre(dRow, CAMPO_NOMBRE_GALLEGO), sUsuario))
                    Case DataRowState.Deleted
                        ' The id comes from the Original version of the deleted row. The names are
                        ' removed before the department.
                        Ejecutar(ConsultasRegistro.dbCmdDeleteSecreDepartamentoIdioma(dRow(0, DataRowVersion.Original), Languages.Spanish))
                        Ejecutar(ConsultasRegistro.dbCmdDeleteSecreDepartamentoIdioma(dRow(0, DataRowVersion.Original), Languages.Gallician))
                        Ejecutar(ConsultasRegistro.dbCmdDeleteSecreDepartamento(dRow(0, DataRowVersion.Original)))
                End Select
            Next
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>A type table for its screen, named sNombreTabla and keyed on its first column.</summary>
    Private Function DameTablaAdministracion(ByVal dbCmd As IDbCommand, ByVal sNombreTabla As String) As DataTable
        ' ds is created here rather than inside the Try, so the Finally block can always dispose
        ' it.
        Dim ds As New DataSet
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, sNombreTabla)
            ' Setting the first column as primary key lets the screen look rows up by id with
            ' Rows.Find. The Copy carries the key with it.
            ds.Tables(sNombreTabla).PrimaryKey = New DataColumn() {ds.Tables(sNombreTabla).Columns(0)}
            Return ds.Tables(sNombreTabla).Copy
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The caller's command is disposed here, so callers hand over ownership and must not
            ' reuse it.
            dbCmd.Dispose()
            ds.Dispose()
        End Try
    End Function

    ''' <summary>A type table's names in one language: Recursos_Castellano for Spanish, Recursos_Gallego for Galician.</summary>
    Private Function DameTablaIdiomas(ByVal dbCmd As IDbCommand, ByVal iIdioma As Integer) As DataTable
        ' Only 1 selects Recursos_Castellano. For example, 2 and any other value such as 3 both
        ' give Recursos_Gallego.
        Return DameTablaAdministracion(dbCmd, If(iIdioma = Languages.Spanish, TABLA_CASTELLANO, TABLA_GALLEGO))
    End Function

    ''' <summary>
    ''' Runs one non-query command and always disposes it, even when it throws. There is no Catch,
    ''' so the error reaches the calling Salvar method, which logs it.
    ''' </summary>
    Private Sub Ejecutar(ByVal dbCmd As IDbCommand)
        Try
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Finally
            dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>The name typed in a language column (an empty cell is an empty name).</summary>
    Private Function Nombre(ByVal dRow As DataRow, ByVal sColumna As String) As String
        ' A DBNull cell becomes "". Any other value is converted with CStr.
        If IsDBNull(dRow(sColumna)) Then Return ""
        Return CStr(dRow(sColumna))
    End Function

#End Region

#Region "Entradas del registro por código"

    ''' <summary>
    ''' One revision of an entry, found by its office, register code and revision number (the register screen's call).
    ''' </summary>
    Public Function DameDatosEntradaRegistro(ByVal iIdDelegacion As Integer, ByVal sNumeroRegistro As String, ByVal iNumeroRevision As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet
        Try
            ' Unlike the id-based overload, this one adds no DocumentacionNumero column. The
            ' revision is sent to the query as text.
            dbCmd = ConsultasRegistro.dbCmdSelectSECRERegistro(iIdDelegacion, sNumeroRegistro, iNumeroRevision.ToString())
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, TABLA_REGISTRO)
            ' ds is not disposed here, so the returned DataSet stays with the caller.
            Return ds
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' dbCmd stays Nothing if the command builder throws, hence the check.
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the stored row iIdRegistro with the screen's values (the register screen's edit); NumeroRevision is
    ''' the revision the screen opened, Revision the one it now holds.
    ''' </summary>
    Public Function ActualizarEntradaDeRegistro(ByVal iIdRegistro As Integer, _
                                                ByVal NumeroRevision As Integer, _
                                                ByVal Id_Registro_Grupo As Generic.ServiceComponents.Number, _
                                                ByVal Id_Departamento As Generic.ServiceComponents.Number, _
                                                ByVal Id_Documento As Generic.ServiceComponents.Number, _
                                                ByVal Fecha As Date, _
                                                ByVal Revision As Integer, _
                                                ByVal Procedencia_Destino As String, _
                                                ByVal remitente_Destinatario As String, _
                                                ByVal Extracto As String, _
                                                ByVal Contesta As String, _
                                                ByVal EsUltimaRevision As Boolean, _
                                                ByVal Remitente_Destinatario_Interno As Generic.ServiceComponents.Number, _
                                                ByVal sUsuario As String) As Integer
        Try
            ' A single update of row iIdRegistro through Ejecutar, which disposes the command.
            ' Convert.ToString turns the internal sender or recipient's Value into text before it
            ' is passed on.
            Ejecutar(ConsultasRegistro.dbCmdUpdateSECRE_Registro(iIdRegistro, Id_Registro_Grupo, Id_Departamento, Id_Documento, Fecha, _
                                                                 Revision.ToString(), Procedencia_Destino, remitente_Destinatario, Extracto, Contesta, _
                                                                 EsUltimaRevision, Convert.ToString(Remitente_Destinatario_Interno.Value), sUsuario))
            ' Returns the same id that was passed in, since no new row is created.
            Return iIdRegistro
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

End Class
