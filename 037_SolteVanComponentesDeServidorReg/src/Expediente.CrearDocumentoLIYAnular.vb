' Partial Expediente members that create, number, annul, fetch and delete order-book and
' incidence-book records of an expediente in the DBCentral database. CrearDocumentoLI creates an
' incidence-book request through Documento, then attaches colegiados, societies with their
' members, site directors and promoters taken from the caller's DataSet. A configured cut-over
' date picks the document type and the relation codes used for all of those links. The annul and
' delete methods reload the books first, act only on the newest or still-open entry, and return a
' Boolean telling whether anything changed. Unexpected exceptions are logged once and replaced by
' LogSavedException, while an already logged LogSavedException is rethrown unchanged.
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable
    'LIBROS DE ORDENES
    Public Function CrearDocumentoLI(ByVal iIdExpediente As Integer, ByVal dSetDatos As DataSet, ByVal bBorrador As Boolean, ByVal sUsuario As String) As Integer
        ' Returns the new document id. With dSetDatos Nothing only the document and, when
        ' bBorrador is False, its approval states and visado mark are created; no people or
        ' promoters are attached.
        Dim idDoc As Integer
        Dim oDoc As Documento
        Dim oArq As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim dSetDatosTmp As DataSet
        Dim dTblModificaciones As DataTable
        Dim dTblPersonal As DataTable
        Dim iIdEntidad As Integer
        Dim dRowColegiado As DataRow
        ' True when the cut-over date has passed; from then on relation codes 30 and 31 are used
        ' instead of 1, 0 and 2.
        Dim bColeActu As Boolean
        ' Set per society member but never read afterwards.
        Dim bColeAnadido As Boolean

        Dim iIdTran As IDbTransaction = Nothing
        Dim iIdConn As IDbConnection = Nothing

        Try
            ' An empty "tipos_modificaciones" table is handed to GuardarDocumentoNuevoLOLI, which
            ' returns the DataSet that is read for the new id.
            dSetDatosTmp = New DataSet
            dTblModificaciones = New DataTable("tipos_modificaciones")
            dSetDatosTmp.Tables.Add(dTblModificaciones)

            ' The catch blocks roll back only if this transaction still holds a connection; the
            ' Finally block closes the transaction and the connection whatever the outcome.
            iIdTran = Database.Item("DBCentral").OpenTransaction
            iIdConn = iIdTran.Connection

            ' Reads the cut-over date from AppSettings on every call. If it is missing or not a
            ' date, CDate throws, which is logged and surfaces as LogSavedException. At or after
            ' that date, type 224 and the new codes apply; before it, type 125 and the old ones.
            If Not (Now < CDate(System.Configuration.ConfigurationSettings.AppSettings.Get("FechaEntradaNuevoCalculoComplejidad"))) Then
                oDoc = New Documento
                dSetDatosTmp = oDoc.GuardarDocumentoNuevoLOLI(iIdExpediente, 1, 224, _
                                                        "Solicitude de Libro de Incidencias", "", "", 1, 0, Now, -1, "", dSetDatosTmp, 9, 0, New Object() {sUsuario}, 2)
                ' The id comes from the first row of the "Documento" table returned by the save
                ' call.
                idDoc = CInt(dSetDatosTmp.Tables("Documento").Rows(0)("Id_Doc"))
                bColeActu = True
            Else
                oDoc = New Documento
                dSetDatosTmp = oDoc.GuardarDocumentoNuevoLOLI(iIdExpediente, 1, 125, _
                                                        "Solicitude de Libro de Incidencias", "", "", 1, 0, Now, -1, "", dSetDatosTmp, 9, 0, New Object() {sUsuario}, 2)
                idDoc = CInt(dSetDatosTmp.Tables("Documento").Rows(0)("Id_Doc"))
                bColeActu = False
            End If

            If dSetDatos IsNot Nothing Then
                ' Ids of colegiados already linked as society members or as single proyectistas.
                ' The later loops check it so nobody is inserted twice.
                Dim ArrayArqDesado As New ArrayList
                Dim iIdArquitecto As Integer

                'datos de colegiados
                Dim dSetColegiados As DataTable
                ' Member rows for one society at a time. The table is cleared for each society and
                ' passed whole to InsertarColegiadoDeDocumento.
                dTblPersonal = New DataTable
                dTblPersonal.Columns.Add("Id_Sociedad")
                dTblPersonal.Columns.Add("Id_Colegiado")
                dTblPersonal.Columns.Add("Porcentaje")
                dTblPersonal.Columns.Add("Firma")
                oArq = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

                If Not dSetDatos.Tables("Proyectistas") Is Nothing AndAlso _
                                dSetDatos.Tables("Proyectistas").Rows.Count > 0 Then
                    For Each drEntidad As DataRow In dSetDatos.Tables("Proyectistas").Rows
                        ' Rows with a null or non-positive Id_Colegiado are skipped. Any type
                        ' other than 1 is handled as a society here; type 1 rows wait for the
                        ' second loop.
                        If Not drEntidad("Id_Colegiado") Is DBNull.Value AndAlso drEntidad("Id_Colegiado") > 0 Then
                            iIdArquitecto = drEntidad("Id_Colegiado")
                            If oArq.DameTipoColegiado(iIdArquitecto) <> 1 Then
                                dSetColegiados = New DataTable
                                dSetColegiados = oArq.GetColegiadosDeSociedad(iIdArquitecto, True)
                                dTblPersonal.Clear()

                                'VID-102
                                Dim sTipoRelProj As String
                                ' Default relation for the society: "1", or "30" after the
                                ' cut-over.
                                sTipoRelProj = "1"
                                If bColeActu = True Then
                                    sTipoRelProj = "30"
                                End If

                                If Not dSetColegiados Is Nothing AndAlso _
                                dSetColegiados.Rows.Count > 0 Then
                                    For Each dRowColegiador As DataRow In dSetColegiados.Rows
                                        bColeAnadido = False
                                        ' A member also listed among the Proyectistas is added
                                        ' with Firma 1.
                                        If dSetDatos.Tables("Proyectistas").Select("Id_Colegiado = " & dRowColegiador("Id_Colegiado")).Length > 0 Then
                                            dRowColegiado = dTblPersonal.NewRow
                                            dRowColegiado("Id_Sociedad") = iIdArquitecto
                                            dRowColegiado("Id_Colegiado") = dRowColegiador("Id_Colegiado")
                                            dRowColegiado("Porcentaje") = 0
                                            dRowColegiado("Firma") = 1
                                            dTblPersonal.Rows.Add(dRowColegiado)

                                            ArrayArqDesado.Add(CInt(dRowColegiador("Id_Colegiado")))
                                            bColeAnadido = True
                                        End If


                                        'VID-102
                                        If dSetDatos.Tables("DirectoresObra").Select("Id_Colegiado = " & dRowColegiador("Id_Colegiado")).Length > 0 Then
                                            'li metemos los CRETS que van como AutorProyecto (30)
                                            'VID-102
                                            sTipoRelProj = "0"
                                            ' Once any member is a site director, the society's
                                            ' relation stays "0", or "30, 31", for the remaining
                                            ' members too; later members never reset it.
                                            If bColeActu = True Then
                                                sTipoRelProj = "30, 31"
                                            End If

                                            ' A member found in both tables was already added
                                            ' above, so this check keeps it from appearing twice
                                            ' in dTblPersonal.
                                            If dTblPersonal.Select("Id_Colegiado = " & dRowColegiador("Id_Colegiado")).Length = 0 Then
                                                dRowColegiado = dTblPersonal.NewRow
                                                dRowColegiado("Id_Sociedad") = iIdArquitecto
                                                dRowColegiado("Id_Colegiado") = dRowColegiador("Id_Colegiado")
                                                dRowColegiado("Porcentaje") = 0
                                                dRowColegiado("Firma") = 1
                                                dTblPersonal.Rows.Add(dRowColegiado)

                                                ArrayArqDesado.Add(CInt(dRowColegiador("Id_Colegiado")))
                                                bColeAnadido = True
                                            End If

                                        End If

                                    Next
                                    ' If no member appears in either table, every member of the
                                    ' society is added with Firma 1. For example, a society with 3
                                    ' members and none listed gives 3 signing rows.
                                    If dTblPersonal Is Nothing OrElse _
                                    dTblPersonal.Rows.Count = 0 Then
                                        For Each dRowColegiador As DataRow In dSetColegiados.Rows
                                            dRowColegiado = dTblPersonal.NewRow
                                            dRowColegiado("Id_Sociedad") = iIdArquitecto
                                            dRowColegiado("Id_Colegiado") = dRowColegiador("Id_Colegiado")
                                            dRowColegiado("Porcentaje") = 0
                                            dRowColegiado("Firma") = 1
                                            dTblPersonal.Rows.Add(dRowColegiado)

                                            ArrayArqDesado.Add(CInt(dRowColegiador("Id_Colegiado")))
                                        Next

                                    ElseIf dTblPersonal.Rows.Count < dSetColegiados.Rows.Count Then
                                        For Each dRowColegiador As DataRow In dSetColegiados.Rows
                                            If ArrayArqDesado.Contains(CInt(dRowColegiador("Id_Colegiado"))) = False Then
                                                dRowColegiado = dTblPersonal.NewRow
                                                dRowColegiado("Id_Sociedad") = iIdArquitecto
                                                dRowColegiado("Id_Colegiado") = dRowColegiador("Id_Colegiado")
                                                dRowColegiado("Porcentaje") = 0
                                                dRowColegiado("Firma") = 0
                                                dTblPersonal.Rows.Add(dRowColegiado)
                                                ArrayArqDesado.Add(CInt(dRowColegiador("Id_Colegiado")))
                                            End If
                                        Next
                                    End If

                                    ' One insertion per society carries the society id, its
                                    ' relation codes and the member table. A society with no
                                    ' members inserts nothing.
                                    oDoc.InsertarColegiadoDeDocumento(iIdExpediente, idDoc, iIdArquitecto, sTipoRelProj, 0, 1, dTblPersonal, 9, New Object() {sUsuario})
                                End If
                            Else
                                Continue For
                            End If
                        End If
                    Next
                    ' Second pass: single colegiados (type 1) not already linked through a society
                    ' are inserted individually, with no member table.
                    For Each drEntidad As DataRow In dSetDatos.Tables("Proyectistas").Rows
                        If Not drEntidad("Id_Colegiado") Is DBNull.Value AndAlso drEntidad("Id_Colegiado") > 0 Then
                            iIdArquitecto = drEntidad("Id_Colegiado")
                            ' ArrayList.Contains compares boxed values with Equals, so an Integer
                            ' and a Short holding the same id do not match, and both forms are
                            ' checked. Ids above 32767 cannot be held in a Short, so only the
                            ' Integer form is checked for them.
                            If oArq.DameTipoColegiado(iIdArquitecto) = 1 AndAlso _
                                    ArrayArqDesado.Contains(iIdArquitecto) = False AndAlso _
                                    (iIdArquitecto > Short.MaxValue OrElse ArrayArqDesado.Contains(CShort(iIdArquitecto)) = False) Then

                                Dim sLstTipoRelacion As String

                                'VID-102
                                'ponemos a los colegiados como Proyectistas
                                If dSetDatos.Tables("DirectoresObra").Select("Id_Colegiado = " & iIdArquitecto).Length > 0 Then
                                    ' A proyectista who is also a site director gets "0", or "30,
                                    ' 31" after the cut-over. Otherwise the code is "1", or "30".
                                    sLstTipoRelacion = "0"
                                    If bColeActu = True Then
                                        sLstTipoRelacion = "30, 31"
                                    End If
                                Else
                                    sLstTipoRelacion = "1"
                                    If bColeActu = True Then
                                        sLstTipoRelacion = "30"
                                    End If
                                End If

                                oDoc.InsertarColegiadoDeDocumento(iIdExpediente, idDoc, iIdArquitecto, sLstTipoRelacion, 0, 1, Nothing, 9, New Object() {sUsuario})
                                ' Recorded so the site-director loop below skips this colegiado.
                                ArrayArqDesado.Add(iIdArquitecto)
                            End If
                        End If
                    Next

                End If
                If Not dSetDatos.Tables("DirectoresObra") Is Nothing AndAlso _
                        dSetDatos.Tables("DirectoresObra").Rows.Count > 0 Then
                    ' Site directors not yet linked as proyectistas or society members are
                    ' inserted with relation "2", or "31" after the cut-over. They are not added
                    ' to ArrayArqDesado, so a director listed twice would be inserted twice.
                    For Each drEntidad As DataRow In dSetDatos.Tables("DirectoresObra").Rows
                        If Not drEntidad("Id_Colegiado") Is DBNull.Value AndAlso drEntidad("Id_Colegiado") > 0 Then
                            iIdArquitecto = drEntidad("Id_Colegiado")
                            If ArrayArqDesado.Contains(iIdArquitecto) = False AndAlso _
                                (iIdArquitecto > Short.MaxValue OrElse ArrayArqDesado.Contains(CShort(iIdArquitecto)) = False) Then

                                Dim sLstTipoRelacion As String

                                'VID-102
                                sLstTipoRelacion = "2"
                                If bColeActu = True Then
                                    sLstTipoRelacion = "31"
                                End If

                                oDoc.InsertarColegiadoDeDocumento(iIdExpediente, idDoc, iIdArquitecto, sLstTipoRelacion, 0, 1, Nothing, 9, New Object() {sUsuario})
                            End If
                        End If
                    Next
                End If
                ' Called only after every colegiado insertion above, so it acts on the full set of
                ' linked colegiados. If Proyectistas and DirectoresObra are both empty, it still
                ' runs.
                oDoc.ActualizaPorcentajeEquitativoColegiados(iIdExpediente, idDoc, sUsuario)
                'datos de entidades (Promotores)
                If Not dSetDatos.Tables("Promotores") Is Nothing AndAlso _
                         dSetDatos.Tables("Promotores").Rows.Count > 0 Then
                    For Each drEntidad As DataRow In dSetDatos.Tables("Promotores").Rows
                        iIdEntidad = drEntidad("Id_Entidad")
                        ' Each promoter gets an equal share rounded to two decimals. With 3
                        ' promoters, 100 / 3 gives 33.33 each, so the total is 99.99 rather than
                        ' 100.
                        oDoc.InsertarEncarganteDeDocumento(Nothing, iIdExpediente, idDoc, iIdEntidad, CSng(Math.Round(100 / dSetDatos.Tables("Promotores").Rows.Count, 2)), New Object() {sUsuario})
                    Next
                End If
            End If

            ' A non-draft document is set to administratively approved and then technically
            ' approved, in that order.
            If Not bBorrador Then
                oDoc.InsertarEstadoDocumento(idDoc, iIdExpediente, _
                    Constantes.EstadosDocumento.AprobadoAdministrativo, New Object() {sUsuario})
                oDoc.InsertarEstadoDocumento(idDoc, iIdExpediente, _
                    Constantes.EstadosDocumento.AprobadoTecnico, New Object() {sUsuario})

                'GrpProtección de Datos (Marcar documentos como visados)
                Try
                    ' The visado mark runs under the "sa" user, and any failure here is swallowed,
                    ' so the id is still returned.
                    oDoc.MarcarDocumentoVisado(Nothing, iIdExpediente, idDoc, Now, -1, -1, New Object() {"sa"})
                Catch ex As Exception
                End Try
            End If

            Return idDoc
        Catch exLog As LogSavedException
            If iIdTran IsNot Nothing AndAlso Not iIdTran.Connection Is Nothing Then
                iIdTran.Rollback()
            End If
            Throw exLog
        Catch ex As Exception
            If iIdTran IsNot Nothing AndAlso Not iIdTran.Connection Is Nothing Then
                iIdTran.Rollback()
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(iIdTran)
            Database.Item("DBCentral").CloseConnection(iIdConn)
        End Try
    End Function
    ''' <summary>
    ''' Sets iNumOrdenAnual from ObtenerNumOrdAnualLOrdenes and iNumOrdenLO to the next order-book
    ''' number of the expediente. iNumOrdenLOActivos and sCodigoBase are left as the caller passed
    ''' them.
    ''' </summary>
    Public Function GetDatosNuevoLibroOrdenes(ByVal iIdExpediente As Integer, ByRef iNumOrdenAnual As Integer, ByRef iNumOrdenLO As Integer, _
                                        ByRef iNumOrdenLOActivos As Integer, ByRef sCodigoBase As String) As Integer
        Dim dCmdSelectLibroOrdenes As IDbCommand
        Dim dSetOrdenes As DataSet
        Dim oPdf As New PdfManager

        Try
            dSetOrdenes = New DataSet
            dCmdSelectLibroOrdenes = Consultas.dbCmdSelectLibroOrdenes(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dCmdSelectLibroOrdenes, dSetOrdenes, "LibrosOrdenes")

            iNumOrdenAnual = ObtenerNumOrdAnualLOrdenes(Nothing)

            If Not dSetOrdenes.Tables("LibrosOrdenes") Is Nothing AndAlso _
                   dSetOrdenes.Tables("LibrosOrdenes").Rows.Count > 0 Then
                ' The next number is the highest OrdenLO plus one. Rows 1, 2 and 3 give 4. With no
                ' rows, or a null in the top row, it is 1.
                If Not dSetOrdenes.Tables("LibrosOrdenes").Select("", "OrdenLO DESC")(0)("OrdenLO") Is DBNull.Value Then
                    iNumOrdenLO = CInt(dSetOrdenes.Tables("LibrosOrdenes").Select("", "OrdenLO DESC")(0)("OrdenLO") + 1)
                Else
                    iNumOrdenLO = 1
                End If
            Else
                iNumOrdenLO = 1
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            dCmdSelectLibroOrdenes = Nothing
            oPdf = Nothing
            dSetOrdenes = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Closes an order book only if it belongs to the expediente and is still open (Fecha_Final
    ''' null). An unknown or already closed id returns False and no transaction is opened.
    ''' </summary>
    Public Function AnularLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdOrden As Integer, _
                            ByVal sMotivo As String, ByVal sUsuario As String) As Boolean
        Dim bCierre As Boolean = False
        Dim dIdTran As IDbTransaction = Nothing
        Dim dCmdUpdate As IDbCommand
        Dim dSetDatos As DataSet
        Try
            dSetDatos = GetDatosLibroOrdenes(iIdExpediente, -1, 2)
            If Not dSetDatos Is Nothing AndAlso _
                Not dSetDatos.Tables("LibrosOrdenes") Is Nothing AndAlso _
                dSetDatos.Tables("LibrosOrdenes").Select("Fecha_Final Is NULL And Id_Orden = " & iIdOrden).Length > 0 Then

                dIdTran = Database.Item("DBCentral").OpenTransaction

                ' Sets the final date and the reason under a transaction committed right after the
                ' single update. A failure rolls it back before the exception is logged.
                dCmdUpdate = Consultas.dbCmdUpdateFechaFinalLibroOrdenes(iIdOrden, sMotivo, New Object() {sUsuario})
                dCmdUpdate.Transaction = dIdTran
                Database.Item("DBCentral").ExecuteQuery(dCmdUpdate)

                dIdTran.Commit()

                bCierre = True
            End If

            Return bCierre
        Catch exLog As LogSavedException
            If Not dIdTran Is Nothing Then dIdTran.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dIdTran Is Nothing Then dIdTran.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dIdTran Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dIdTran)
                dIdTran = Nothing
            End If
            dSetDatos = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Annuls a book's archive only when it is the last one in the chain. For example, with
    ''' Orden_Archivo 1, 2 and 3, annulling the archive with order 3 returns True, while order 2
    ''' returns False and changes nothing.
    ''' </summary>
    Public Function AnularArchivoLibroOrdenes(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdArchivo As Integer, _
                            ByVal sMotivo As String, ByVal dSetDatosLO As DataSet, ByVal sUsuario As String) As Boolean
        Dim dCmdUpdate As IDbCommand
        Dim oDoc As Documento
        Dim iOrden As Integer
        Dim bCerrarTrans As Boolean
        Dim bCierre As Boolean = False

        Try
            ' Book data is reloaded only when neither data nor a transaction is given; a caller
            ' that passes its own transaction is expected to pass dSetDatosLO too.
            If dSetDatosLO Is Nothing AndAlso dbTrans Is Nothing Then
                dSetDatosLO = GetDatosLibroOrdenes(iIdExpediente, -1, 2)
            End If

            ' Exactly one row must match the archive id; zero or duplicate matches return False.
            If dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Archivo = " & iIdArchivo).Length = 1 Then
                'obtenemos el orden statico del registro que queremos cerrar
                iOrden = dSetDatosLO.Tables("LibrosOrdenes").Select("Id_Archivo = " & iIdArchivo)(0)("Orden_Archivo")
                'Si el archivo es el ultimo de la cadena se puede cerrar, si no NO
                If iOrden = dSetDatosLO.Tables("LibrosOrdenes").Select("", "Orden_Archivo DESC")(0)("Orden_Archivo") Then
                    ' The method commits, rolls back and closes only a transaction it opened
                    ' itself (bCerrarTrans). A transaction passed in is left for the caller to
                    ' commit.
                    If dbTrans Is Nothing Then
                        dbTrans = Database.Item("DBCentral").OpenTransaction
                        bCerrarTrans = True
                    Else
                        bCerrarTrans = False
                    End If

                    oDoc = New Documento

                    ' Removing the archive from the order-book category and annulling its CVE
                    ' entry share one transaction, so both happen or, on rollback, neither does.
                    oDoc.EliminarArchivoCategoria(dbTrans, iIdArchivo, _
                                     SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos.LibroOrdenes, sUsuario)

                    oDoc.AnularArchivoCVE(dbTrans, iIdArchivo, sMotivo, SolteVan.ComponentesDeServidor.Constantes.TiposAnulacionArchivoCVE.AnuladoPorUsuario, -1, "", Nothing, New Object() {sUsuario})

                    If bCerrarTrans Then dbTrans.Commit()

                    bCierre = True
                End If
            End If
            Return bCierre
        Catch exLog As LogSavedException
            If Not dbTrans Is Nothing And bCerrarTrans Then dbTrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbTrans Is Nothing And bCerrarTrans Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbTrans Is Nothing And bCerrarTrans Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                dbTrans = Nothing
            End If
            dCmdUpdate = Nothing
            oDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Creates a certified-copy work of the given title type for the owning entity and returns its
    ''' id. A non-draft copy is also marked visado and given both approval states.
    ''' </summary>
    Public Function CrearDocumentoCopiaAutenticada(ByVal iIdExpediente As Integer, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdTramite As Byte, _
                            ByVal bBorrador As Boolean, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As Integer
        Dim oDoc As Documento
        Dim dSetDatosTmp As DataSet
        Dim oTablasTipos As TablasTipos
        Dim dTblModificaciones As DataTable
        Dim idDoc As Integer

        Try
            dSetDatosTmp = New DataSet
            dTblModificaciones = New DataTable("tipos_modificaciones")
            dSetDatosTmp.Tables.Add(dTblModificaciones)
            oDoc = New Documento
            oTablasTipos = New TablasTipos
            ' sNombreTipo is looked up but not used afterwards.
            Dim sNombreTipo As String = oTablasTipos.DameNombreEnTablaDeIdioma("Tipos_Documentos_Titulos", iIdTipoDocumentoTitulo, 2)
            idDoc = oDoc.GuardarTrabajoNuevo(iIdExpediente, iIdTipoDocumentoTitulo, dTblModificaciones, 1, 1, 3, 2, 0, 2, True, Nothing, Nothing, _
                            SolteVan.ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.NINGUNO, iIdEntidadPropietario, New Object() {"sa"})
            If Not bBorrador Then
                ' Waits one second between creating the work and marking it visado with the
                ' current time.
                System.Threading.Thread.Sleep(1000)
                ' Here, unlike CrearDocumentoLI, a failed visado mark is not swallowed; it is
                ' logged and surfaces as LogSavedException.
                oDoc.MarcarDocumentoVisado(Nothing, iIdExpediente, idDoc, Now, -1, -1, New Object() {"sa"})
                oDoc.InsertarEstadoDocumento(Nothing, idDoc, iIdExpediente, _
                    Constantes.EstadosDocumento.AprobadoAdministrativo, New Object() {sUsuario})
                oDoc.InsertarEstadoDocumento(Nothing, idDoc, iIdExpediente, _
                    Constantes.EstadosDocumento.AprobadoTecnico, New Object() {sUsuario})
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
        Return idDoc
    End Function
    ''' <summary>
    ''' Shortcut that always counts the download as a "Web" one.
    ''' </summary>
    Public Function GetArchivoLibroOrdenes(ByVal iIdArchivo As Integer) As Byte()
        Try
            Return GetArchivoLibroOrdenes(iIdArchivo, True)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    Public Function GetArchivoLibroOrdenes(ByVal iIdArchivo As Integer, ByVal bWeb As Boolean) As Byte()
        Dim oDoc As Documento
        Try
            oDoc = New Documento
            Dim bArchivo As Byte() = oDoc.GetBytesArchivosCategoria(iIdArchivo)
            ' A download is recorded only when bytes were found and bWeb is True; a Nothing result
            ' is returned without recording anything.
            If bArchivo IsNot Nothing AndAlso bWeb Then
                ActualizarDescargadoArchivoLibroOrdenes(iIdArchivo, "Web")
            End If
            Return bArchivo
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
        End Try
    End Function
    Public Function GetUltimosLibrosOrdenesColegiado(ByVal iIdColegiado As Integer, ByVal dFechaInicio As Date) As DataSet
        Dim dCmd As IDbCommand
        Try
            Dim dstDatos As New DataSet
            ' The time of day is dropped by the round trip through a short date string, so 14:30
            ' on a given day becomes 00:00 of that day and the whole start day is included.
            dCmd = Consultas.dbCmdSelectLibrosOrdenesColegiado(iIdColegiado, CDate(dFechaInicio.ToShortDateString))
            Database.Item("DBCentral").GetDataSetFromQuery(dCmd, dstDatos, "LibrosOrdenes")
            Return dstDatos
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dCmd = Nothing
        End Try
    End Function
    'accedemos a la bbdd y no sobre los datos que tiene el cliente
    Public Function EliminarLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdOrden As Integer) As Boolean
        Dim dCmd As IDbCommand
        Dim dstDatos As DataSet
        Try
            Dim bBorrado As Boolean = False
            ' Deletion is allowed only for an entry that exists, has no archive attached
            ' (Id_Archivo null) and has the highest OrdenLO in the expediente.
            dstDatos = GetDatosLibroOrdenesBBDD(iIdExpediente, 2)
            If Not dstDatos Is Nothing AndAlso _
               Not dstDatos.Tables("LibrosOrdenes") Is Nothing AndAlso _
               dstDatos.Tables("LibrosOrdenes").Rows.Count > 0 Then

                If dstDatos.Tables("LibrosOrdenes").Select("Id_Orden = " & iIdOrden).Length > 0 Then
                    If dstDatos.Tables("LibrosOrdenes").Select("Id_Orden = " & iIdOrden)(0)("Id_Archivo") Is DBNull.Value Then
                        ' For example, with OrdenLO 1, 2 and 3, only the entry holding 3 can be
                        ' deleted; deleting the one holding 2 returns False.
                        If dstDatos.Tables("LibrosOrdenes").Select("", "OrdenLO Desc")(0)("Id_Orden") = dstDatos.Tables("LibrosOrdenes").Select("Id_Orden = " & iIdOrden)(0)("Id_Orden") Then

                            dCmd = Consultas.dbCmdDeleteLibroOrdenes(iIdExpediente, iIdOrden)
                            ' Runs without an explicit transaction, as one delete command.
                            Database.Item("DBCentral").ExecuteQuery(dCmd)
                            bBorrado = True
                        End If
                    End If
                End If
            End If

            Return bBorrado
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dCmd = Nothing

            dstDatos = Nothing
        End Try
    End Function
    'accedemos a la bbdd y no sobre los datos que tiene el cliente
    Public Function EliminarLibroIncidencias(ByVal iIdExpediente As Integer, ByVal iIdOrden As Integer) As Boolean
        Dim dCmd As IDbCommand
        Dim dstDatos As DataSet
        Try
            Dim bBorrado As Boolean = False
            ' Same rules as EliminarLibroOrdenes, applied to the "LibrosIncidencias" table: the
            ' entry must exist, have no archive and hold the highest OrdenLO.
            dstDatos = GetDatosLibroIncidenciasBBDD(iIdExpediente, 2)
            If Not dstDatos Is Nothing AndAlso _
               Not dstDatos.Tables("LibrosIncidencias") Is Nothing AndAlso _
               dstDatos.Tables("LibrosIncidencias").Rows.Count > 0 Then

                If dstDatos.Tables("LibrosIncidencias").Select("Id_Orden = " & iIdOrden).Length > 0 Then
                    If dstDatos.Tables("LibrosIncidencias").Select("Id_Orden = " & iIdOrden)(0)("Id_Archivo") Is DBNull.Value Then
                        If dstDatos.Tables("LibrosIncidencias").Select("", "OrdenLO Desc")(0)("Id_Orden") = dstDatos.Tables("LibrosIncidencias").Select("Id_Orden = " & iIdOrden)(0)("Id_Orden") Then

                            ' Runs without an explicit transaction; True is returned only after
                            ' the delete command has executed.
                            dCmd = Consultas.dbCmdDeleteLibroIncidencias(iIdExpediente, iIdOrden)
                            Database.Item("DBCentral").ExecuteQuery(dCmd)
                            bBorrado = True
                        End If
                    End If
                End If
            End If

            Return bBorrado
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dCmd = Nothing

            dstDatos = Nothing
        End Try
    End Function

End Class
