' Lists documentation files from a current folder and an archive folder, moves deleted documents
' into a renamed copy under a subfolder, and writes uploaded bytes into folders chosen by
' documentation type, with EstaDentroDeRuta checking that every built path stays under its base
' folder. The rest wraps "DBCentral" queries: entity lookups, owner and NIF inserts, address
' inserts and updates, collaborations, a web user lookup and colegiado data sets. Every public
' method catches failures the same way: a LogSavedException is rethrown as it is, and any other
' exception is logged and replaced by a new LogSavedException. The methods that take an
' IDbTransaction bind their commands to it and leave commit or rollback to the caller.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Imports Generic.ServiceComponents

Partial Public Class Entidad
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Builds one table of files from two folders. The current folder's rows come first, then the
    ''' archive folder's rows. The Ruta column is sRutaRelativa joined to the bare file name, so a
    ''' row does not say which folder it came from. A file named the same in both folders gives two
    ''' rows with the same Ruta. For example, sRutaRelativa "docs" and the file "C:\act\a.pdf" give
    ''' "docs\a.pdf". A missing folder adds no rows, so if both are missing the result is an empty
    ''' table that still has both columns.
    ''' </summary>
    Public Function GetDocumentacionFicheros(ByVal sRutaDirectorioDocumentacion As String, ByVal sRutaDirectorioDocumentacionAlmacen As String _
                                             , ByVal sRutaRelativa As String) As DataTable

        Try
            Dim dtDocumentos As New DataTable("DocumentacionArchivos")
            dtDocumentos.Columns.Add("Ruta", Type.GetType("System.String"))
            dtDocumentos.Columns.Add("Fecha", Type.GetType("System.DateTime"))

            Dim sUnDocumento As String
            If System.IO.Directory.Exists(sRutaDirectorioDocumentacion) Then

                For Each sUnDocumento In System.IO.Directory.GetFiles(sRutaDirectorioDocumentacion)
                    ' The date is read from the folder joined to the file name, which is the same
                    ' file that GetFiles returned.
                    dtDocumentos.Rows.Add(System.IO.Path.Combine(sRutaRelativa, IOUtils.GetFileNameFromPath(sUnDocumento)) _
                                          , IOUtils.GetLastModifyDateTime(System.IO.Path.Combine(sRutaDirectorioDocumentacion, _
                                                                                                 IOUtils.GetFileNameFromPath(sUnDocumento))))
                Next
            End If

            ' Same loop for the archive folder. Its rows are appended after the current folder's
            ' rows, and their Ruta is built the same way.
            If System.IO.Directory.Exists(sRutaDirectorioDocumentacionAlmacen) Then
                For Each sUnDocumento In System.IO.Directory.GetFiles(sRutaDirectorioDocumentacionAlmacen)
                    dtDocumentos.Rows.Add(System.IO.Path.Combine(sRutaRelativa, IOUtils.GetFileNameFromPath(sUnDocumento)) _
                                          , IOUtils.GetLastModifyDateTime(System.IO.Path.Combine(sRutaDirectorioDocumentacionAlmacen, _
                                                                                                 IOUtils.GetFileNameFromPath(sUnDocumento))))
                Next

            End If

            Return dtDocumentos

        Catch ex As LogSavedException
            ' Already logged further down, so it is passed on without being logged a second time.
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Lists files from sRuta with Almacen 0, then from the matching archive folder with Almacen 1.
    ''' Columns added by name only are String columns, so Fecha_Creacion and Almacen hold text. If
    ''' neither folder has files, the result is the unnamed table from the declaration, with no
    ''' columns and no rows.
    ''' </summary>
    Public Function CargarListDocumentos(ByVal sRuta As String) As DataTable

        Try
            Dim fs As String()
            Dim i As Integer
            Dim fr As DataRow
            Dim sUnDocumento As String

            Dim dtDocumentos As New DataTable
            Dim sRutaDocumentacion As String
            Dim sRutaDocumentacionAlmacen As String
            'Montamos estructura del datatable

            If System.IO.Directory.Exists(sRuta) Then
                fs = System.IO.Directory.GetFiles(sRuta)
                If fs.Length > 0 Then
                    ' The table and its columns are created only when the first folder actually
                    ' has files.
                    dtDocumentos = New DataTable("Documentos")
                    dtDocumentos.Columns.Add("Documento")
                    dtDocumentos.Columns.Add("Fecha_Creacion")
                    dtDocumentos.Columns.Add("Almacen")
                    dtDocumentos.Columns.Add("RutaBase")

                    For i = 0 To fs.Length - 1
                        fr = dtDocumentos.NewRow()
                        sUnDocumento = fs.GetValue(i)
                        ' Documento holds only the file name, and RutaBase holds the folder it was
                        ' found in. The caller needs both to rebuild the full path.
                        fr(0) = IOUtils.GetFileNameFromPath(sUnDocumento)
                        fr(1) = IOUtils.GetLastModifyDateTime(sUnDocumento)
                        fr(2) = 0
                        fr(3) = sRuta
                        dtDocumentos.Rows.Add(fr)
                    Next

                Else
                    ' No hay documentos
                End If
            Else
                ' No existe la ruta
            End If

            'Si existe el directorio comprobamos que tenga contenido

            sRutaDocumentacion = GetPathConfig("DocumentacionActual")
            sRutaDocumentacionAlmacen = GetPathConfig("DocumentacionAlmacen")

            ' Maps the current-documentation path to the archive path by a lowercase text replace.
            ' For example, sRuta "D:\Doc\Actual\X", current "D:\Doc\Actual" and archive
            ' "D:\Doc\Almacen" give "d:\doc\almacen\x". The archive rows therefore carry a
            ' lowercased RutaBase. Windows paths ignore case, so the folder found is still the
            ' same one.
            sRuta = sRuta.ToLower.Replace(sRutaDocumentacion.ToLower, sRutaDocumentacionAlmacen.ToLower)

            If System.IO.Directory.Exists(sRuta) Then
                fs = System.IO.Directory.GetFiles(sRuta)
                If fs.Length > 0 Then
                    ' The first pass may already have built the columns, so they are created here
                    ' only if it did not.
                    If dtDocumentos.Columns.Count = 0 Then
                        dtDocumentos = New DataTable("Documentos")
                        dtDocumentos.Columns.Add("Documento")
                        dtDocumentos.Columns.Add("Fecha_Creacion")
                        dtDocumentos.Columns.Add("Almacen")
                        dtDocumentos.Columns.Add("RutaBase")
                    End If
                    For i = 0 To fs.Length - 1
                        fr = dtDocumentos.NewRow()
                        sUnDocumento = fs.GetValue(i)
                        fr(0) = IOUtils.GetFileNameFromPath(sUnDocumento)
                        fr(1) = IOUtils.GetLastModifyDateTime(sUnDocumento)
                        fr(2) = 1
                        fr(3) = sRuta
                        dtDocumentos.Rows.Add(fr)
                    Next

                Else
                    ' No hay documentos
                End If
            Else
                ' No existe la ruta
            End If

            Return dtDocumentos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Moves a document into the deleted-files subfolder under a new name that records the user and
    ''' the time. It returns that new name, or "" when the file does not exist, in which case
    ''' nothing is moved.
    ''' </summary>
    Public Function EliminarDocumento(ByVal sRutaDocumentacion As String, ByVal sFile As String, ByVal sUsuario As String) As String

        Dim sRutaCompleto As String
        Dim sRutaEliminados As String
        Dim sRutaDestino As String
        Dim sNombreFinal As String = ""

        Dim sFecha As String
        Try
            sRutaEliminados = Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionEliminados")
            ' The configured subfolder name is placed under the documentation folder.
            sRutaEliminados = System.IO.Path.Combine(sRutaDocumentacion, sRutaEliminados)

            'Obtenemos ruta completa del archivo
            sRutaCompleto = System.IO.Path.Combine(sRutaDocumentacion, sFile)
            ' Rejects any sFile whose full path falls outside the documentation folder, such as
            ' "..\x.txt".
            If Not EstaDentroDeRuta(sRutaDocumentacion, sRutaCompleto) Then
                Throw New ArgumentException("Nombre de archivo no valido", "sFile")
            End If
            If System.IO.File.Exists(sRutaCompleto) Then
                ' When sRutaDocumentacion is rooted, sRutaEliminados is rooted as well, and
                ' Path.Combine returns the rooted second argument unchanged.
                sRutaDestino = System.IO.Path.Combine(sRutaDocumentacion, sRutaEliminados)
                'Comprobamos si la ruta existe
                If Not System.IO.Directory.Exists(sRutaDestino) Then
                    System.IO.Directory.CreateDirectory(sRutaDestino)
                End If

                'Movemos el archivo Añadiendo como prefijo la palabra "Eliminado"+Usuario+Fecha_Actual al nombre del archivo a eliminar
                sFecha = Now.ToString().Replace("/", "").Replace(" ", "").Replace(":", "")
                sNombreFinal = "Eliminado_" + sUsuario + "_" + sFecha + "_" + sFile
                ' sUsuario is part of the new name, so the built name is checked too. A value
                ' containing ".." or separators could otherwise place the file outside the deleted
                ' folder.
                If Not EstaDentroDeRuta(sRutaDestino, System.IO.Path.Combine(sRutaDestino, sNombreFinal)) Then
                    Throw New ArgumentException("Nombre de archivo no valido", "sUsuario")
                End If
                sRutaDestino = System.IO.Path.Combine(sRutaDestino, sNombreFinal)

                ' File.Move throws if the destination already exists. That exception is then
                ' logged and replaced like any other.
                System.IO.File.Move(sRutaCompleto, sRutaDestino)

            End If

            Return sNombreFinal

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Writes the uploaded bytes to a file under the folder configured for iTipoDocumentacion and
    ''' returns the full path it wrote. Types 1, 2 and 3 select three different config keys, and any
    ''' other value leaves the path empty, so the method returns "" without writing anything.
    ''' </summary>
    Public Function AsociarArchivoaElementodeDocumentacion(ByVal sElementoDeDocumentacion As String _
                                           , ByVal iTipoDocumentacion As Byte _
                                           , ByVal oArchivo() As Byte _
                                           , ByVal sNombreArchivo As String _
                                           , ByVal sUsuario As String) As String
        Try
            'obtenemos la ruta
            Dim sRutaDocumentacion As String = ""
            Select Case iTipoDocumentacion
                Case 1
                    sRutaDocumentacion = GetPathConfig("DocumentacionColegiados")
                    Exit Select
                Case 2

                    sRutaDocumentacion = GetPathConfig("DocumentacionDocumentos")
                    Exit Select
                Case 3

                    sRutaDocumentacion = GetPathConfig("DocumentacionRegistros")
                    Exit Select
            End Select

            'Si tenemos ruta
            If sRutaDocumentacion <> "" Then
                'Montamos ruta de destino con el elemento de documentacion
                Dim sRutaDestino As String = System.IO.Path.Combine(sRutaDocumentacion, sElementoDeDocumentacion) + "\"
                ' An element that climbs out of the base folder, such as "..\x", is rejected. An
                ' empty element passes, because base plus "\" still lies under base, and then the
                ' file goes directly into the base folder.
                If Not EstaDentroDeRuta(sRutaDocumentacion, sRutaDestino) Then
                    Throw New ArgumentException("Elemento de documentacion no valido", "sElementoDeDocumentacion")
                End If
                'y con el nombre del documento
                If Not IsNothing(oArchivo) Then
                    Dim sRutaDeDestinoConSuNombreDeArchivo As String = System.IO.Path.Combine(sRutaDestino, sNombreArchivo)
                    ' The file name is checked against the element folder, so names with
                    ' separators or ".." cannot leave it.
                    If Not EstaDentroDeRuta(sRutaDestino, sRutaDeDestinoConSuNombreDeArchivo) Then
                        Throw New ArgumentException("Nombre de archivo no valido", "sNombreArchivo")
                    End If
                    If System.IO.File.Exists(sRutaDeDestinoConSuNombreDeArchivo) Then
                        ' When the name is already taken, a suffix is added before the extension
                        ' in the form _day_month_ year_hour_minute_second. The parts are not
                        ' zero-padded, and there is a space before the year.
                        sRutaDeDestinoConSuNombreDeArchivo = IOUtils.GetFileNameWithoutExtension(sRutaDeDestinoConSuNombreDeArchivo) _
                                                & "_" & Now.Day & "_" & Now.Month & "_ " & Now.Year & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second _
                                                & IOUtils.GetFileExtension(sRutaDeDestinoConSuNombreDeArchivo)
                    End If
                    ' Si no existe la ruta la creamos
                    If Not System.IO.Directory.Exists(sRutaDestino) Then
                        System.IO.Directory.CreateDirectory(sRutaDestino)
                    End If

                    ' FileMode.Create creates the file or overwrites any file already at this
                    ' path.
                    Dim oFS As New System.IO.FileStream(sRutaDeDestinoConSuNombreDeArchivo, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                    oFS.Write(oArchivo, 0, oArchivo.Length)
                    oFS.Close()
                    ' The caller gets back the path actually used, which may include the timestamp
                    ' suffix.
                    Return sRutaDeDestinoConSuNombreDeArchivo
                Else
                    Return ""
                End If
            Else
                Return ""
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reports whether sRuta resolves to a location strictly inside sRutaBase. GetFullPath resolves
    ''' ".." and relative parts against the current directory. The base then gets exactly one
    ''' trailing separator, so the sibling "C:\docs2" does not match the base "C:\docs". For
    ''' example, base "C:\docs" with "C:\docs\..\x" resolves to "C:\x", which gives False. "C:\docs"
    ''' itself gives False, while "C:\docs\" gives True. The comparison ignores case.
    ''' </summary>
    Private Shared Function EstaDentroDeRuta(ByVal sRutaBase As String, ByVal sRuta As String) As Boolean
        Dim sBase As String = System.IO.Path.GetFullPath(sRutaBase).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) _
                              & System.IO.Path.DirectorySeparatorChar
        Dim sCompleta As String = System.IO.Path.GetFullPath(sRuta)
        Return sCompleta.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function iGetEntidadDeColegio(ByVal sCodigoColegio As String) As Integer
        Dim iResultado As Integer

        Dim oDBCmd As IDbCommand
        Try

            oDBCmd = Consultas.dbCmdSelectIdEntidadDeColegio(sCodigoColegio)
            ' CInt turns Nothing into 0 and throws on DBNull. That exception is then logged like
            ' any other.
            iResultado = CInt(Database.Item("DBCentral").GetScalarFromQuery(oDBCmd))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The command is disposed on every path. The check skips disposal when the query
            ' builder failed before assigning it.
            If Not oDBCmd Is Nothing Then
                oDBCmd.Dispose()
                oDBCmd = Nothing
            End If
        End Try
        Return iResultado
    End Function


    ''' <summary>
    ''' Inserts the owner row and then the first NIF history row, both on the caller's transaction,
    ''' so they commit or roll back together. The NIF history row starts at Now. Both inserts share
    ''' the same audit fragments built from sUsuario.
    ''' </summary>
    Public Sub InsertarEncargante(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdTipoEntidad As Integer, ByVal sNIF As String _
                       , ByVal iIdPropietario As Integer, ByVal iIdEntidadColegial As Integer _
                       , ByVal sObservaciones As String, ByVal sUsuario As String)
        Dim oAuditValues() As Object = New Object() {sUsuario}
        Dim oDBCmd As IDbCommand
        Dim oDbCmdNif As IDbCommand
        Try
            Dim sAuditInto As String = "", sAuditValues As String = ""
            ' Without audit columns, both fragments stay "" and the inserts carry no audit data.
            If Audit.IsAuditColumnsPresent() Then
                sAuditInto = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            oDBCmd = Consultas.dbCmdInsertEntidadPropietario(iIdEntidad, iIdTipoEntidad, sNIF, iIdPropietario, iIdEntidadColegial, sObservaciones, sAuditInto, sAuditValues)
            oDBCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(oDBCmd)

            'insertamos el nif....
            oDbCmdNif = Consultas.dbCmdInsertNuevoNIF(iIdEntidad, sNIF, Now, sAuditInto, sAuditValues)
            oDbCmdNif.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(oDbCmdNif)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'tabla domiciliosentidades
    Public Function InsertDomicilio(ByVal dbTrans As IDbTransaction, ByVal iidEntidad As Integer, ByVal iIdTipoDomicilio As Integer _
                    , ByVal bMandarFactura As Boolean, ByVal dtFechaInicial As DateTime, ByVal sCalle As String _
                    , ByVal sNumero As String, ByVal sPiso As String, ByVal sCp As String, ByVal iIdMunicipio As Integer _
                    , ByVal iIdLocalidad As Integer, oAuditValues() As Object) As Integer

        Dim oDBCmd As IDbCommand
        Dim sCodDomicilio As String

        Try
            ' The new address code is taken first because both inserts below need the same value:
            ' one uses it as the address key and the other as the link to the entity.
            sCodDomicilio = (Database.Item("DBCentral").Sequences.GetNextSequence(Constantes.Secuencias.Domicilios)).ToString

            oDBCmd = Consultas.dbCmdInsertDatosDomicilios(sCodDomicilio, sCalle, sNumero, sPiso _
                                                              , sCp, iIdMunicipio, New Number(iIdLocalidad), dtFechaInicial _
                                                              , oAuditValues)
            oDBCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(oDBCmd)

            ' The second row links the entity to the new address, together with its type, the
            ' invoice flag and the same start date.
            oDBCmd = Consultas.dbCmdInsertDatosObjetosDomicilios(iidEntidad, sCodDomicilio, iIdTipoDomicilio _
                                                                  , bMandarFactura, dtFechaInicial _
                                                                  , oAuditValues)

            oDBCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(oDBCmd)

            ' The code is a String and is converted to Integer implicitly by the return type.
            Return sCodDomicilio
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Function

    'tabla domiciliosentidades
    Public Sub UpdateDomicilio(ByVal dbTrans As IDbTransaction, ByVal iIdDomicilio As Integer _
                               , ByVal iIdEntidad As Integer, ByVal iIdTipoDomicilio As Integer _
                               , ByVal sCalle As String, ByVal sNumero As String, ByVal sPiso As String _
                               , ByVal sCodigoPostal As String, ByVal iIdMunicipio As Integer, ByVal iIdLocalidad As Number _
                               , ByVal bMandarFactura As Boolean, ByVal oAuditValues() As Object, ByVal dSetGeoreferencias As DataSet)


        Dim sAUDITPAISSET As String
        Dim sAuditInt As String
        Dim sAuditValues As String
        Dim bMandaFacturas As Integer
        Dim oDBCmdObjetosDomicilios As IDbCommand
        Dim oDBCmdDomicilios As IDbCommand
        Dim iResultadoGeoreferencias As Integer = 0
        Try
            ' If the database has no audit columns, sAUDITPAISSET stays Nothing and is passed as
            ' Nothing to both update builders.
            If Audit.IsAuditColumnsPresent() Then
                sAUDITPAISSET = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

                sAuditInt = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The Boolean is stored as 1 or 0 for the link update.
            If bMandarFactura = True Then
                bMandaFacturas = 1
            Else
                bMandaFacturas = 0
            End If

            ' The address fields are updated first. The link row is updated next, keyed by entity
            ' and address, and both run on the caller's transaction.
            oDBCmdDomicilios = Consultas.dbCmdUpdateDatosDomicilios(iIdDomicilio _
                                            , sCalle, sNumero, sPiso _
                                            , iIdMunicipio, iIdLocalidad, sCodigoPostal, sAUDITPAISSET)
            oDBCmdDomicilios.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(oDBCmdDomicilios)


            oDBCmdObjetosDomicilios = Consultas.dbCmdUpdateDatosObjetosDomicilios(iIdEntidad, iIdDomicilio, iIdTipoDomicilio, bMandaFacturas, sAUDITPAISSET)
            oDBCmdObjetosDomicilios.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(oDBCmdObjetosDomicilios)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Each command is disposed on its own, so a failure in the second builder still
            ' releases the first command.
            If oDBCmdDomicilios IsNot Nothing Then
                oDBCmdDomicilios.Dispose()
                oDBCmdDomicilios = Nothing
            End If
            If oDBCmdObjetosDomicilios IsNot Nothing Then
                oDBCmdObjetosDomicilios.Dispose()
                oDBCmdObjetosDomicilios = Nothing
            End If
        End Try

    End Sub


    Public Sub InsertaColaboracion(ByVal iIdEntidad As Integer, ByVal iIdEntidadColaboradora As Integer, ByVal Fecha_Inicio As Date, ByVal Fecha_Fin As Date, sAuditInsertInto As String, sAuditInsertValues As String)

        Dim oDBCmd As IDbCommand

        Try
            ' Unlike the methods that take a transaction, this runs on its own. The caller must
            ' build the audit fragments.
            oDBCmd = Consultas.dbCmdInsertEntidadesColaboradorasDeEntidad(iIdEntidad, iIdEntidadColaboradora, Fecha_Inicio, Fecha_Fin, sAuditInsertInto, sAuditInsertValues)
            Database.Item("DBCentral").ExecuteQuery(oDBCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDBCmd Is Nothing Then
                oDBCmd.Dispose()
                oDBCmd = Nothing
            End If
        End Try
    End Sub

    Public Sub EliminarColaboracion(ByVal iIdEntidad As Integer, ByVal iIdEntidadColaboradora As Integer)

        Dim oDBCmd As IDbCommand

        Try
            ' Deletes the collaboration between the two given entities. No transaction is used.
            oDBCmd = Consultas.dbCmdEliminarEntidadColaboradoraDeEntidad(iIdEntidad, iIdEntidadColaboradora)
            Database.Item("DBCentral").ExecuteQuery(oDBCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDBCmd Is Nothing Then
                oDBCmd.Dispose()
                oDBCmd = Nothing
            End If
        End Try
    End Sub

    Public Function GetUsuarioWebCE(ByVal login As String, ByVal pass As String) As DataSet
        Dim oDBCmd As IDbCommand
        Dim ds As New DataSet
        Try
            oDBCmd = Consultas.dbCmdUsuariosWebCE(login, pass)
            ' Rows come back in the table "Validacion_Usuarios". After a failure, the method
            ' throws rather than returning a partly filled DataSet.
            Database.Item("DBCentral").GetDataSetFromQuery(oDBCmd, ds, "Validacion_Usuarios")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDBCmd Is Nothing Then
                oDBCmd.Dispose()
                oDBCmd = Nothing
            End If
        End Try

        Return ds
    End Function

    Public Function GetEntidadColaboradoraDeEntidad(ByVal iIdEntidad As Integer, ByVal iIdEntidadColaboradora As Integer) As DataSet
        Try
            Dim oDs As New DataSet
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectEntidadColaboradoraDeEntidad(iIdEntidad, iIdEntidadColaboradora)
            ' Each call returns a new DataSet whose single table is "Colaboraciones".
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, oDs, "Colaboraciones")

            Return oDs

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Public Function GetEntidadesColaboradorasDeEntidad(ByVal iIdEntidad As Integer) As DataSet
        Try
            Dim oDs As New DataSet
            ' Same table name as the single-pair lookup, so callers can read both results the same
            ' way.
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectEntidadesColaboradorasDeEntidad(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, oDs, "Colaboraciones")

            Return oDs

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    'Monta la lista de Ids Encargantes
    Public Function GetIdsEncargantesDelPropietario(ByVal iIdEntidad As Integer) As List(Of Integer)

        Dim oDs As DataSet
        Dim oDr As DataRow
        Dim oDBCmd As IDbCommand
        Dim oLIds As New List(Of Integer)

        Try

            oDs = New DataSet
            oDBCmd = Consultas.dbCmdSelectIdsEncargantesCSW(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(oDBCmd, oDs, "IdsEncargantes")

            ' Each id_Entidad is parsed from its string form. A DBNull value gives "" and
            ' Integer.Parse throws, so the failure is logged.
            For Each oDr In oDs.Tables("IdsEncargantes").Rows
                oLIds.Add(Integer.Parse(oDr.Item("id_Entidad").ToString))
            Next

            Return oLIds

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the colegiados plus an "Entidad" table of their ids and types, and their addresses,
    ''' mails and phones. The ids are joined into an SQL-style list, so 7 and 9 build "(7,9," which
    ''' is cut back to "(7,9)". With no rows the list stays "(", its length is 1, and three empty
    ''' tables are added instead, so callers always find "Domicilios", "Mails" and "Telefonos".
    ''' </summary>
    Public Function GetColegiadosCSW() As DataSet
        Dim oDBCmd As IDbCommand
        Dim oDs As DataSet
        Dim oDr As DataRow
        Dim oDt As DataTable
        Dim oDbCmd2 As IDbCommand
        Dim sWhere As String = "("
        Dim oColeg As Entidad
        Try
            oDs = New DataSet
            oDbCmd2 = Consultas.dbCmdSelectColegiadosCSW("")
            Database.Item("DBCentral").GetDataSetFromQuery(oDbCmd2, oDs, "Colegiados")
            oDt = New DataTable("Entidad")
            oDt.Columns.Add("Id_Entidad", Type.GetType("System.Int32"))
            oDt.Columns.Add("Id_Tipo_Entidad", Type.GetType("System.Int32"))
            For Each oDr In oDs.Tables("Colegiados").Rows
                Dim oDrNewEntidad As DataRow
                oDrNewEntidad = oDt.NewRow
                oDrNewEntidad("Id_Entidad") = oDr("Id_Entidad")
                oDrNewEntidad("Id_Tipo_Entidad") = oDr("Id_Tipo_Entidad")
                oDt.Rows.Add(oDrNewEntidad)
                sWhere = sWhere & (oDr("Id_Entidad") & ",")
            Next
            oDs.Tables.Add(oDt)
            If sWhere.LastIndexOf(",") >= 0 Then
                sWhere = sWhere.Substring(0, sWhere.LastIndexOf(",")) & ")"
            End If
            If sWhere.Length > 1 Then
                ' The contact lookups run on a new Entidad and fill this same oDs.
                oColeg = New Entidad
                oColeg.GetDomiciliosEntidades(sWhere, oDs, 2)
                oColeg.GetMailsEntidades(sWhere, oDs, 2)
                oColeg.GetTelefonosEntidades(sWhere, oDs, 2)
            Else
                'metemos las tablas vacias q faltan
                oDs.Tables.Add(New DataTable("Domicilios"))
                oDs.Tables.Add(New DataTable("Mails"))
                oDs.Tables.Add(New DataTable("Telefonos"))
            End If

            Return oDs
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    Public Function GetColegiadosDeSociedadCSW(ByVal pIdSociedad As Integer) As DataSet
        Dim oDBCmd As IDbCommand
        Dim oDs As DataSet
        Dim oDr As DataRow
        Dim oDt As DataTable
        Try
            oDs = New DataSet
            ' Returns only the "ColegiadosDeSociedad" table. No contact tables are added here.
            oDBCmd = Consultas.dbCmdSelectColegiadosDeSociedadCSW(pIdSociedad, True)
            Database.Item("DBCentral").GetDataSetFromQuery(oDBCmd, oDs, "ColegiadosDeSociedad")

            Return oDs
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    Public Function GetColegiadoCSW(ByVal pIdEntidad As Integer) As DataSet
        Dim oDBCmd As IDbCommand
        Dim oDs As DataSet
        Dim oDr As DataRow
        Dim oDt As DataTable
        Dim oDbCmd2 As IDbCommand
        Dim sWhere As String = "("
        Dim oColeg As Entidad
        Try
            oDs = New DataSet
            ' Same steps as GetColegiadosCSW, but the query is limited by this id, so the id list
            ' holds only what that query returns.
            oDbCmd2 = Consultas.dbCmdSelectColegiadosCSW(pIdEntidad.ToString)
            Database.Item("DBCentral").GetDataSetFromQuery(oDbCmd2, oDs, "Colegiados")
            oDt = New DataTable("Entidad")
            oDt.Columns.Add("Id_Entidad", Type.GetType("System.Int32"))
            oDt.Columns.Add("Id_Tipo_Entidad", Type.GetType("System.Int32"))
            For Each oDr In oDs.Tables("Colegiados").Rows
                Dim oDrNewEntidad As DataRow
                oDrNewEntidad = oDt.NewRow
                oDrNewEntidad("Id_Entidad") = oDr("Id_Entidad")
                oDrNewEntidad("Id_Tipo_Entidad") = oDr("Id_Tipo_Entidad")
                oDt.Rows.Add(oDrNewEntidad)
                sWhere = sWhere & (oDr("Id_Entidad") & ",")
            Next
            oDs.Tables.Add(oDt)
            If sWhere.LastIndexOf(",") >= 0 Then
                sWhere = sWhere.Substring(0, sWhere.LastIndexOf(",")) & ")"
            End If
            If sWhere.Length > 1 Then
                oColeg = New Entidad
                oColeg.GetDomiciliosEntidades(sWhere, oDs, 2)
                oColeg.GetMailsEntidades(sWhere, oDs, 2)
                oColeg.GetTelefonosEntidades(sWhere, oDs, 2)
            Else
                'metemos las tablas vacias q faltan
                oDs.Tables.Add(New DataTable("Domicilios"))
                oDs.Tables.Add(New DataTable("Mails"))
                oDs.Tables.Add(New DataTable("Telefonos"))
            End If

            Return oDs
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Wraps the single id in a one-item list and returns whatever GetEntidadesCSW builds for that
    ''' list.
    ''' </summary>
    Public Function GetEntidadCSW(ByVal iIdEntidad As Integer) As DataSet
        Dim oListaIdEntidad As New List(Of Integer)
        oListaIdEntidad.Add(iIdEntidad)
        Return GetEntidadesCSW(oListaIdEntidad)
    End Function

End Class
