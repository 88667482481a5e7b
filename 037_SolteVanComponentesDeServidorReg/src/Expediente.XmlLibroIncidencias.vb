' Builds the XML data for an incident book, serves and marks downloads of its stored files, annuls
' incident books and their files, and resolves storage paths for the files of a case or document.
' Incident-book data arrives as DataSets from GetDatosLibroIncidencias, and the XML builder reads
' named tables and columns from them. Every method here handles errors the same way: a
' LogSavedException is rethrown unchanged, while any other exception is logged through LogServer
' and replaced by a new LogSavedException, so an error is logged once however deep it starts.
' Transactions on "DBCentral" that a method opens itself are committed, rolled back on failure and
' closed in Finally; a transaction passed in by the caller is left for the caller to finish.
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos.Documentacion
Imports System.Security.Cryptography
Imports Generic.Databases
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos.Licencias
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Archivos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports Generic.WorkFlow
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable


#Region "Constantes Privadas"

#End Region

#Region "Funciones Publicas"

#Region "Libro de Incidencias"

#Region "Utilidades"

#Region "Obtener XML"

    ''' <summary>
    ''' Returns the OuterXml of one InfoLibroIncidencias element holding a draft flag, the work
    ''' description and location, a page range and eight participant lists. dSet must hold DatosObra
    ''' with at least one row and LibrosIncidencias; when iIdDocumento is -1 it must also hold the
    ''' eight role tables. iIdExpediente is not read here.
    ''' </summary>
    Private Function GetXmlDatosLibroIncidencias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIncidencia As Integer, ByVal dSet As DataSet, ByVal bEsBorrador As Boolean) As String
        Dim drPersonal As DataRow
        Dim OXmlDoc As Xml.XmlDocument
        Try
            OXmlDoc = New Xml.XmlDocument
            Dim otmpNode As Xml.XmlElement

            Dim oNode As Xml.XmlElement = OXmlDoc.CreateElement("InfoLibroIncidencias")

            ' The draft state is written as the number 1 or 0, not as True or False.
            If bEsBorrador Then
                Utilities.CrearElementoXML(OXmlDoc, oNode, "Borrador", 1)
            Else
                Utilities.CrearElementoXML(OXmlDoc, oNode, "Borrador", 0)
            End If

            'Datos Obra (Descripcion,Emplazamiento)
            Utilities.CrearElementoXML(OXmlDoc, oNode, "Descripcion", CStr(dSet.Tables("DatosObra").Rows(0).Item("Descripcion")))
            ' Only row 0 of DatosObra is read. An empty table, or a DBNull in Descripcion or
            ' Emplazamiento (CStr cannot convert it), raises an exception that reaches the caller
            ' as LogSavedException.
            Utilities.CrearElementoXML(OXmlDoc, oNode, "Emplazamiento", CStr(dSet.Tables("DatosObra").Rows(0).Item("Emplazamiento")))

            'Asignamos Pagina Inicial y Final
            If iIdIncidencia = -1 Then
                'Si es una nueva la pagina incial es 1 y la final 50
                Utilities.CrearElementoXML(OXmlDoc, oNode, "Pagina_Inicial", 1)
                Utilities.CrearElementoXML(OXmlDoc, oNode, "Pagina_Final", 50)
            Else
                ' Rows for this incidencia are sorted by Orden_Archivo descending, so element 0 is
                ' its latest file and that file's Pagina_Final sets the next range. If no row
                ' matches, indexing the empty array throws and the catch turns it into
                ' LogSavedException.
                Dim drPaginas As DataRow = dSet.Tables("LibrosIncidencias").Select("Id_incidencia = " & iIdIncidencia, "Orden_Archivo DESC")(0)
                If drPaginas Is Nothing OrElse drPaginas("Pagina_Final") Is DBNull.Value Then
                    'Si es un borrador la pagina incial es 1 y la final 50
                    Utilities.CrearElementoXML(OXmlDoc, oNode, "Pagina_Inicial", 1)
                    Utilities.CrearElementoXML(OXmlDoc, oNode, "Pagina_Final", 50)
                Else
                    'Si es un actualización añadimos 50 a la última
                    Utilities.CrearElementoXML(OXmlDoc, oNode, "Pagina_Inicial", drPaginas("Pagina_Final") + 1)
                    ' Page ranges advance in blocks of 50. With a stored Pagina_Final of 100, the
                    ' line above writes Pagina_Inicial 101 and this line writes Pagina_Final 150.
                    ' The additions rely on late binding of the column value.
                    Utilities.CrearElementoXML(OXmlDoc, oNode, "Pagina_Final", drPaginas("Pagina_Final") + 50)
                End If
            End If

            '1. Promotores
            If iIdDocumento = -1 Then
                ' With no document, participants come from the current role tables. Each row adds
                ' one child with the NOMBRE column. Each role element is appended even when its
                ' table has no rows.
                otmpNode = OXmlDoc.CreateElement("Promotores")
                For Each drPersonal In dSet.Tables("Promotores").Rows
                    Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Promotor", drPersonal.Item(NOMBRE))
                Next
                oNode.AppendChild(otmpNode)

                '2. Directores Obra
                otmpNode = OXmlDoc.CreateElement("DirectoresObra")
                For Each drPersonal In dSet.Tables("DirectoresObra").Rows
                    Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Director_Obra", drPersonal.Item(NOMBRE))
                Next
                oNode.AppendChild(otmpNode)

                '3. Directores Ejecucion
                otmpNode = OXmlDoc.CreateElement("DirectoresEjecucion")
                For Each drPersonal In dSet.Tables("DirectoresEjecucion").Rows
                    Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Director_Ejecucion", drPersonal.Item(NOMBRE))
                Next
                oNode.AppendChild(otmpNode)

                '4. Constructores
                otmpNode = OXmlDoc.CreateElement("Constructores")
                For Each drPersonal In dSet.Tables("Constructores").Rows
                    Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Constructor", drPersonal.Item(NOMBRE))
                Next
                oNode.AppendChild(otmpNode)

                '5. Coordinadores de Seguridad y Salud
                otmpNode = OXmlDoc.CreateElement("CoordinadoresSS")
                For Each drPersonal In dSet.Tables("CoordinadoresSS").Rows
                    Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_CoordinadorSS", drPersonal.Item(NOMBRE))
                Next
                oNode.AppendChild(otmpNode)

                '6. Proyectistas de Seguridad y Salud
                otmpNode = OXmlDoc.CreateElement("Proyectistas")
                For Each drPersonal In dSet.Tables("Proyectistas").Rows
                    Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Proyectista", drPersonal.Item(NOMBRE))
                Next
                oNode.AppendChild(otmpNode)

                '7. Coordinadores SS_proyecto
                Dim otmpNode2 As Xml.XmlElement = OXmlDoc.CreateElement("CoordinadoresSS_Proyecto")
                ' The same pattern uses a second variable. The tag names here are
                ' "CoordinadoresSS_Proyecto" and "AutorSS_proyecto", while the document branch
                ' below writes "CoordinadoresSSProyecto" and "AutoresSSProyecto". XML consumers
                ' therefore see different element names depending on iIdDocumento.
                For Each drPersonal In dSet.Tables("CoordinadoresSS_proyecto").Rows
                    Utilities.CrearElementoXML(OXmlDoc, otmpNode2, "Nombre_CoordinadorSS_Proyecto", drPersonal.Item(NOMBRE))
                Next
                oNode.AppendChild(otmpNode2)

                '8. Autores SS_proyecto
                otmpNode = OXmlDoc.CreateElement("AutorSS_proyecto")
                For Each drPersonal In dSet.Tables("AutorSS_proyecto").Rows
                    Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_AutorSS_Proyecto", drPersonal.Item(NOMBRE))
                Next
                oNode.AppendChild(otmpNode)
            Else
                '1. Promotores
                otmpNode = OXmlDoc.CreateElement("Promotores")
                ' With a document, names come from its LibrosIncidencias row, where each role is
                ' stored as one "|"-separated string. For example, "A||B |" splits into "A", "",
                ' "B " and "", which yields the elements "A" and "B ". Trim is used only for the
                ' emptiness test, so kept names are not trimmed. A DBNull column gives "" through
                ' ToString and adds no children.
                Dim arrNombre() As String = dSet.Tables("LibrosIncidencias").Select("Id_Documento = " & iIdDocumento)(0)("Propietario").ToString.Split("|"c)
                For Each sNombre As String In arrNombre
                    If sNombre.Trim <> "" Then
                        Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Promotor", sNombre)
                    End If
                Next
                oNode.AppendChild(otmpNode)

                '2.Direccion facultativa
                otmpNode = OXmlDoc.CreateElement("DirectoresObra")
                ' The row is looked up again by Id_Documento for each role. If no row matches, the
                ' (0) index throws and the call ends in LogSavedException.
                Dim arrNombreDirFac() As String = dSet.Tables("LibrosIncidencias").Select("Id_Documento = " & iIdDocumento)(0)("Direccion_facultativa").ToString.Split("|"c)
                For Each sNombreDirFac As String In arrNombreDirFac
                    ' Empty or blank pieces are skipped here, as for the other roles.
                    If sNombreDirFac.Trim <> "" Then
                        Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Director_Obra", sNombreDirFac)
                    End If
                Next
                oNode.AppendChild(otmpNode)

                '3. Director Ejecucion
                otmpNode = OXmlDoc.CreateElement("DirectoresEjecucion")
                Dim arrNombreDirEje() As String = dSet.Tables("LibrosIncidencias").Select("Id_Documento = " & iIdDocumento)(0)("Director_Ejecucion").ToString.Split("|"c)
                For Each sNombreDirEje As String In arrNombreDirEje
                    If sNombreDirEje.Trim <> "" Then
                        Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Director_Ejecucion", sNombreDirEje)
                    End If
                Next
                oNode.AppendChild(otmpNode)

                '4. Constructor
                otmpNode = OXmlDoc.CreateElement("Constructores")
                Dim arrNombreConst() As String = dSet.Tables("LibrosIncidencias").Select("Id_Documento = " & iIdDocumento)(0)("Constructor").ToString.Split("|"c)
                For Each sNombreConst As String In arrNombreConst
                    If sNombreConst.Trim <> "" Then
                        Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Constructor", sNombreConst)
                    End If
                Next
                oNode.AppendChild(otmpNode)

                '5. Coordinador de Seguridad y Salud
                otmpNode = OXmlDoc.CreateElement("CoordinadoresSS")
                Dim arrNombreCoorSS() As String = dSet.Tables("LibrosIncidencias").Select("Id_Documento = " & iIdDocumento)(0)("CoordinadorSS").ToString.Split("|"c)
                For Each sNombreCoorSS As String In arrNombreCoorSS
                    If sNombreCoorSS.Trim <> "" Then
                        Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_CoordinadorSS", sNombreCoorSS)
                    End If
                Next
                oNode.AppendChild(otmpNode)

                '6 Proyectista de Seguridad y Salud
                otmpNode = OXmlDoc.CreateElement("Proyectistas")
                Dim arrNombreProyecSS() As String = dSet.Tables("LibrosIncidencias").Select("Id_Documento = " & iIdDocumento)(0)("Proyectista").ToString.Split("|"c)
                For Each sNombreProyecSS As String In arrNombreProyecSS
                    If sNombreProyecSS.Trim <> "" Then
                        Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_Proyectista", sNombreProyecSS)
                    End If
                Next
                oNode.AppendChild(otmpNode)

                '7. Coordinador de Seguridad y Salud Proyecto
                otmpNode = OXmlDoc.CreateElement("CoordinadoresSSProyecto")
                Dim arrNombreCoorSSProyecto() As String = dSet.Tables("LibrosIncidencias").Select("Id_Documento = " & iIdDocumento)(0)("CoordinadorSS_Proyecto").ToString.Split("|"c)
                For Each sNombreCoorSSProyecto As String In arrNombreCoorSSProyecto
                    If sNombreCoorSSProyecto.Trim <> "" Then
                        Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_CoordinadorSS_Proyecto", sNombreCoorSSProyecto)
                    End If
                Next
                oNode.AppendChild(otmpNode)

                '8. Autor Seguridad y Salud Proyecto
                otmpNode = OXmlDoc.CreateElement("AutoresSSProyecto")
                Dim arrNombreAutorSSProyecto() As String = dSet.Tables("LibrosIncidencias").Select("Id_Documento = " & iIdDocumento)(0)("AutorSS_Proyecto").ToString.Split("|"c)
                For Each sNombreAutorSSProyecto As String In arrNombreAutorSSProyecto
                    If sNombreAutorSSProyecto.Trim <> "" Then
                        Utilities.CrearElementoXML(OXmlDoc, otmpNode, "Nombre_AutorSS_Proyecto", sNombreAutorSSProyecto)
                    End If
                Next
                oNode.AppendChild(otmpNode)
            End If
            ' The root element is attached only after all children are built, so the document has
            ' exactly one root.
            OXmlDoc.AppendChild(oNode)

            ' No XML declaration node is created, so the returned string starts directly with the
            ' InfoLibroIncidencias element.
            Return OXmlDoc.OuterXml
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            OXmlDoc = Nothing
        End Try
    End Function

#End Region

#End Region

#Region "Recuperar Pagina Libro Incidencias"
    ''' <summary>
    ''' Treats the request as a web download, so a successful read also marks the file as downloaded
    ''' by "Web".
    ''' </summary>
    Public Function GetArchivoLibroIncidencias(ByVal iIdArchivo As Integer) As Byte()
        Try
            Return GetArchivoLibroIncidencias(iIdArchivo, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reads the file bytes through Documento.GetBytesArchivosCategoria. The download is recorded
    ''' only when bytes came back and bWeb is True; with bWeb False nothing is written to the
    ''' database.
    ''' </summary>
    Public Function GetArchivoLibroIncidencias(ByVal iIdArchivo As Integer, ByVal bWeb As Boolean) As Byte()
        Dim oDoc As Documento
        Dim oBytes As Byte()
        Try
            oDoc = New Documento
            oBytes = oDoc.GetBytesArchivosCategoria(iIdArchivo)
            ' The download mark is written after the read and outside any transaction. If that
            ' update fails, the caller gets LogSavedException instead of the bytes that were
            ' already read.
            If Not oBytes Is Nothing AndAlso bWeb Then
                ActualizarDescargadoArchivoLibroIncidencias(iIdArchivo, "Web")
            End If
            Return oBytes
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
        End Try
    End Function

#End Region

#Region "Actualizar Descargado"
    ''' <summary>
    ''' The update command comes from dbCmdUpdateDescargadoArchivoLibroIncidencias, with the user
    ''' passed inside an Object array. It runs directly on "DBCentral" with no transaction attached.
    ''' </summary>
    Private Sub ActualizarDescargadoArchivoLibroIncidencias(ByVal iIdArchivo As Integer, ByVal sUsuario As String)

        Try
            Dim oDBCmd As IDbCommand

            oDBCmd = dbCmdUpdateDescargadoArchivoLibroIncidencias(iIdArchivo, New Object() {sUsuario})
            Database.Item("DBCentral").ExecuteQuery(oDBCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' iIdOrden is matched against Id_incidencia. The book is closed by an update built from the
    ''' reason and user, run inside a transaction this method owns. The method returns True only
    ''' when that update was committed, and False when there is no data or nothing is still open.
    ''' </summary>
    Public Function AnularLibroIncidencias(ByVal iIdExpediente As Integer, ByVal iIdOrden As Integer, ByVal sMotivo As String, ByVal sUsuario As String) As Boolean
        Dim oDBTran As IDbTransaction = Nothing
        Dim oDSet As DataSet
        Dim drs() As DataRow
        Dim dr As DataRow
        Dim j As Integer
        Dim bRes As Boolean = False

        Try
            oDSet = GetDatosLibroIncidencias(iIdExpediente, -1, 2)

            If Not oDSet Is Nothing AndAlso Not oDSet.Tables("LibrosIncidencias") Is Nothing Then
                ' The book counts as still open if any of its rows has a null Fecha_Final. When
                ' every row for that incidencia already has an end date, nothing is written, so a
                ' second call returns False.
                Dim oDRAux() As DataRow = oDSet.Tables("LibrosIncidencias").Select("Fecha_Final IS NULL AND Id_incidencia = " & iIdOrden)
                If oDRAux.Length > 0 Then
                    oDBTran = Database.Item("DBCentral").OpenTransaction

                    Dim oDBCmd As IDbCommand = dbCmdUpdateFechaFinalLibroIncidencias(iIdOrden, sMotivo, New Object() {sUsuario})
                    ' The command must be enlisted in the transaction before it runs; without this
                    ' it would execute outside it and Commit would not cover it.
                    oDBCmd.Transaction = oDBTran

                    Database.Item("DBCentral").ExecuteQuery(oDBCmd)
                    oDBTran.Commit()
                    bRes = True
                End If

            End If

            Return bRes
        Catch ex As LogSavedException
            ' The rollback runs only if the transaction was opened, so an error while loading the
            ' data skips it.
            If Not oDBTran Is Nothing Then
                oDBTran.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If Not oDBTran Is Nothing Then
                oDBTran.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The transaction is closed after a commit and after a rollback alike, and the
            ' reference is cleared so no later step reuses it.
            If Not oDBTran Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(oDBTran)
                oDBTran = Nothing
            End If
            oDSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Annuls one incident-book file only when it is the newest in the LibrosIncidencias table, and
    ''' returns True when that happened. dSetDatosLO is loaded here only when both it and dbTrans
    ''' are Nothing. A Nothing dataset combined with a supplied transaction makes the table access
    ''' throw, which surfaces as LogSavedException.
    ''' </summary>
    Public Function AnularArchivoLibroIncidencias(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdArchivo As Integer, ByVal sMotivo As String, ByVal dSetDatosLO As DataSet, ByVal sUsuario As String) As Boolean
        Dim oDBCmd As IDbCommand
        Dim bCommit As Boolean
        Dim bProcesado As Boolean = False
        Dim oDoc As Documento
        Dim iOrden As Integer
        Try
            'Loa datos de la Licencia de Obra recurimos a la función correspondientes

            If dSetDatosLO Is Nothing AndAlso dbTrans Is Nothing Then
                dSetDatosLO = GetDatosLibroIncidencias(iIdExpediente, -1, 2)
            End If

            ' Exactly one row must match the file. Zero matches or duplicates leave everything
            ' untouched and the method returns False.
            If dSetDatosLO.Tables("LibrosIncidencias").Select("Id_Archivo = " & iIdArchivo).Length = 1 Then
                iOrden = dSetDatosLO.Tables("LibrosIncidencias").Select("Id_Archivo = " & iIdArchivo)(0)("Orden_Archivo")
                ' The comparison is against the highest Orden_Archivo across all rows of the
                ' table. With orders 1, 2 and 3, only the file with order 3 can be annulled, and
                ' asking for order 2 returns False.
                If iOrden = dSetDatosLO.Tables("LibrosIncidencias").Select("", "Orden_Archivo DESC")(0)("Orden_Archivo") Then
                    ' bCommit records ownership. Only a transaction opened here is committed,
                    ' rolled back or closed by this method; a caller's transaction is left open
                    ' for the caller.
                    If dbTrans Is Nothing Then
                        dbTrans = Database.Item("DBCentral").OpenTransaction
                        bCommit = True
                    Else
                        bCommit = False
                    End If

                    'Anular el archivo y los documentos que contengan el archivo
                    oDoc = New Documento
                    ' Both calls share dbTrans. Removing the file from the incident-book category
                    ' and annulling its CVE with the ModificacionExpediente type therefore commit
                    ' or roll back together.
                    oDoc.EliminarArchivoCategoria(dbTrans, iIdArchivo, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.LibroIncidencias, sUsuario)
                    oDoc.AnularArchivoCVE(dbTrans, iIdArchivo, sMotivo, ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE.ModificacionExpediente, -1, "", Nothing, sUsuario)

                    If bCommit Then
                        dbTrans.Commit()
                    End If
                    bProcesado = True
                End If
            End If

            Return bProcesado
        Catch ex As LogSavedException
            ' The non-short-circuit And evaluates both sides; this is harmless here because both
            ' operands are plain checks.
            If Not dbTrans Is Nothing And bCommit = True Then
                dbTrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing And bCommit = True Then
                dbTrans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbTrans Is Nothing And bCommit = True Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                dbTrans = Nothing
            End If
            oDBCmd = Nothing
            oDoc = Nothing
        End Try
    End Function

#End Region

#Region "obtener la ruta del archivo de un expediente"
    ''' <summary>
    '''  devolvuelve la ruta del archivo de un expediente en el almacén de archivo
    ''' </summary>
    ''' <param name="dbtrans">objeto de transaccion</param>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <returns>devuelve un string con la ruta del archivo</returns>
    ''' <remarks></remarks>
    Public Function DameExpedienteAlmacen(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal bDevolverRutaAbsoluta As Boolean) As String
        ' Only the first row of the Archivos table is used, in the order DameArchivosExpediente
        ' returns it. bDevolverRutaAbsoluta chooses between the store-relative path and the
        ' absolute path.
        Dim iIdArchivo As Integer
        Dim strrutaarchivo As String = ""
        Dim oEE As New DataSet
        Dim oED As New EstructuraDocumental

        Try

            oEE = oED.DameArchivosExpediente(dbtrans, iIdExpediente)

            If oEE.Tables("Archivos").Rows.Count > 0 Then
                ' No sorting is applied, so when a case has several files, the choice depends on
                ' the row order of the returned table.
                iIdArchivo = oEE.Tables("Archivos").Rows.Item(0).Item("id_archivo")

                If Not bDevolverRutaAbsoluta Then
                    strrutaarchivo = oED.DamerutaAlmacenArchivo(iIdArchivo)
                Else
                    strrutaarchivo = oED.DamerutaAbsolutaAlmacenArchivo(iIdArchivo)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oED = Nothing
        End Try
        ' The return sits after Try, so a case without files yields "", not Nothing.
        Return strrutaarchivo
    End Function

    ''' <summary>
    '''  devolvuelve la ruta del archivo de un expediente en el almacén de archivo
    ''' </summary>
    ''' <param name="dbtrans">objeto de transaccion</param>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <returns>devuelve un string con la ruta del archivo</returns>
    ''' <remarks></remarks>
    Public Function DameExpedienteAlmacen(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer) As String
        Try
            ' Defaults to the store-relative path, not the absolute one.
            Return DameExpedienteAlmacen(dbtrans, iIdExpediente, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

#End Region

#Region "obtener la ruta del archivo de un documento"

    ''' <summary>
    '''  devolvuelve la ruta del archivo de un documento en el almacén de archivo
    ''' </summary>
    ''' <param name="dbtrans">objeto de transaccion</param>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <returns>devuelve un string con la ruta del archivo</returns>
    ''' <remarks></remarks>
    Public Function DameDocumentoAlmacen(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bDevolverRutaAbsoluta As Boolean) As String
        ' Works like DameExpedienteAlmacen but lists files through DameArchivosDocumento, filtered
        ' by both case and document. Only the first row is used, and "" is returned when there are
        ' none.
        Dim iIdArchivo As Integer
        Dim strrutaarchivo As String = ""
        Dim oEE As New DataSet
        Dim oED As New EstructuraDocumental

        Try
            oEE = oED.DameArchivosDocumento(dbtrans, iIdExpediente, iIdDocumento)

            If oEE.Tables("Archivos").Rows.Count > 0 Then

                ' The first listed file decides the path; no sorting or filtering by category
                ' happens here.
                iIdArchivo = oEE.Tables("Archivos").Rows.Item(0).Item("id_archivo")
                If Not bDevolverRutaAbsoluta Then
                    strrutaarchivo = oED.DamerutaAlmacenArchivo(iIdArchivo)
                Else
                    strrutaarchivo = oED.DamerutaAbsolutaAlmacenArchivo(iIdArchivo)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oED = Nothing
        End Try
        Return strrutaarchivo
    End Function

    ''' <summary>
    '''  devolvuelve la ruta del archivo de un documento en el almacén de archivo
    ''' </summary>
    ''' <param name="dbtrans">objeto de transaccion</param>
    ''' <param name="iIdExpediente">identificador del expediente</param>
    ''' <returns>devuelve un string con la ruta del archivo</returns>
    ''' <remarks></remarks>
    Public Function DameDocumentoAlmacen(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        Try
            ' Defaults to the store-relative path, matching the case-level overload.
            Return DameDocumentoAlmacen(dbtrans, iIdExpediente, iIdDocumento, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

#End Region


#End Region

End Class
