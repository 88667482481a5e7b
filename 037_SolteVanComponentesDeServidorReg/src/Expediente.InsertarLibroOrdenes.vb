Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Xml
Imports Generic.ServiceComponents.IOUtils
Imports SolteVan.ComponentesDeServidor.SIC
Imports SolteVan.ComponentesDeServidor.Colegiados
Imports SolteVan.ComponentesDeServidor.DatosParticulares
Imports SolteVan.ComponentesDeServidor.Documentos
Imports itextsharp.text
Imports itextsharp.text.pdf
Imports Generic.Reports
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Servicios

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Constantes"


    'Consultas
#End Region ' Constantes

#Region "Métodos Libro de Órdenes"

    ''' <summary>
    '''     Metodo que modifica los datos del libro de ordenes asociado a un expediente
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdOrden">Identificador del libro de ordenes</param>
    ''' <param name="iEstadoNuevo">Estado a modificar</param>
    ''' <param name="iEstadoAnterior">Estado anterior a la modificación</param>
    ''' <param name="sMotivoAnulacion">Motivo por el cual se anula la orden</param>
    ''' <param name="oAuditValues">Array utilizado en la auditoría. Los dos primeros cammpos del array
    ''' deben de ser el login del usuario y el idioma</param>
    ''' <param name="dFechaRecepcion">Fecha de recepción de la orden</param>
    ''' <param name="bImpreso">Estado de si la orden se ha impreso o no</param>
    ''' <returns>True si se ha modificado correctamente el libro de ordenes
    '''          False si se ha producido algún error</returns>
    Public Function ModificarDatosLibroOrdenes(ByVal iIdExpediente As Integer, _
                                   ByVal iIdOrden As Integer, _
                                   ByVal dFechaRecepcion As DateTime, _
                                   ByVal iEstadoNuevo As ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes, _
                                   ByVal iEstadoAnterior As ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes, _
                                   ByVal bImpreso As Boolean, _
                                   ByVal sMotivoAnulacion As String, _
                                   ByVal dSetDatos As DataSet, _
                                   ByVal oAuditValues() As Object) As Boolean


        Dim bTodoOk As Boolean = True
        Dim myCmd As IDbCommand

        Try
            ' Each state keeps only its own fields. Obsoleta and Pendiente clear both the
            ' reception date and the motive, Anulada clears the date, and Recibida clears the
            ' motive. Any other state passes both values through unchanged.
            Select Case iEstadoNuevo
                Case ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Obsoleta
                    ' DateTime.MinValue is what the update below receives instead of a reception
                    ' date.
                    dFechaRecepcion = DateTime.MinValue
                    sMotivoAnulacion = ""

                Case ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Pendiente
                    dFechaRecepcion = DateTime.MinValue
                    sMotivoAnulacion = ""

                Case ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Anulada
                    dFechaRecepcion = DateTime.MinValue
                    ' If the order was already annulled, the code falls through to the general
                    ' update and keeps the motive passed in.
                    If Not (iEstadoAnterior = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Anulada) Then
                        ' An order that was not already annulled is passed to AnularLibroOrdenes
                        ' and the method returns at once. The update below never runs on this
                        ' path, so the print flag, dSetDatos and the cleared reception date are
                        ' not written. oAuditValues(0), the user login, must be present.
                        AnularLibroOrdenes(iIdExpediente, iIdOrden, sMotivoAnulacion, oAuditValues(0))
                        Return True
                    End If

                Case ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Recibida
                    sMotivoAnulacion = ""
            End Select

            ' The print flag is sent as a number, so True becomes 1 and False becomes 0.
            myCmd = Consultas.dbCmdUpdateDatoslibroOrdenes(iIdExpediente, iIdOrden, _
                                                 IIf(bImpreso = True, 1, 0), _
                                                 iEstadoNuevo, _
                                                 dFechaRecepcion, _
                                                 sMotivoAnulacion, _
                                                 oAuditValues)

            ' This update is not enlisted in any transaction.
            Database.Item("DBCentral").ExecuteQuery(myCmd)

            ' The parts are rewritten with a Nothing transaction, so this write and the status
            ' update above commit separately. If this step fails, the new status is already
            ' stored.
            If Not (dSetDatos Is Nothing) Then
                ActualizarLibroOrdenes(Nothing, iIdExpediente, iIdOrden, dSetDatos, oAuditValues(0))
            End If

            ' bTodoOk is never set to False, so errors reach the caller as LogSavedException
            ' rather than as a False result.
            Return bTodoOk

        Catch Exc As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown unchanged. Any other
            ' exception is logged once and replaced by a LogSavedException. Every method below
            ' follows the same pattern.
            Throw Exc

        Catch Exc As Exception
            LogServer.SaveErrorInLogFile(Exc)
            Throw New LogSavedException()

        Finally
            myCmd = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Obtiene los datos necesarios para generar el libro de ordenes de un expediente en BBDD
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdioma">Identificador del idioma</param>
    ''' <returns>DataSet con los datos necesarios para generar el libro de ordenes</returns>
    Private Function GetDatosLibroOrdenesBBDD(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataSet
        ' Builds the DataSet for the order-book report: the title, the orders, the addresses, the
        ' signing members and the commissioners of the expediente, plus the members and
        ' commissioners of its antecedent when one is recorded.
        Dim myDataSetLibroOrdenes As DataSet
        Dim myCmd As IDbCommand
        Dim sIdExpAntecedente As String
        Dim iIdExpediente_Antecedente As Integer

        Try

            myDataSetLibroOrdenes = New DataSet()

            'Pongo el nombre del expediente con la descripcion del tipo en la tabla de Expediente
            myCmd = Consultas.dbCmdSelectExpediente_Titulo(iIdExpediente)
            ' Each query fills its own named table in the shared DataSet, so a new table needs a
            ' name not already used here.
            Database.Item("DBCentral").GetDataSetFromQuery(myCmd, myDataSetLibroOrdenes, TABLA_EXPEDIENTE)

            'Obtengo los datos del libro de ordenes
            myCmd = Consultas.dbCmdSelectLibroOrdenes(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(myCmd, myDataSetLibroOrdenes, "LibrosOrdenes")

            'Obtengo las direcciones de "Situación de Expediente", "Del promotor", "Del Proyecto/Obra"
            Me.GetDireccionesExpediente(iIdExpediente, myDataSetLibroOrdenes, iIdioma)

            'Obtengo los datos de los visados del expediente (proyectos y trabajos profesionales)
            myDataSetLibroOrdenes.Tables.Add(Me.GetExpedienteColegiadosFirmantesFunciones(iIdExpediente).Tables(0).Copy)

            'Obtengo los encargantes
            myDataSetLibroOrdenes.Tables.Add(Me.GetExpedienteEncargantesPorDocumento(iIdExpediente).Tables(0).Copy)

            'Consulto el expediente antecedente
            sIdExpAntecedente = GetExpedienteAntecedente(iIdExpediente)

            'Si existe un expediente antecedente añado los datos al Dataset
            If (sIdExpAntecedente.Trim <> "") Then
                ' This block is reached only when GetExpedienteAntecedente returned a non-blank
                ' code.
                Dim miDT As DataTable
                ' The antecedent is recorded as a code, so it is turned into its id before its
                ' parts are loaded.
                iIdExpediente_Antecedente = GetIdExpedienteCodigo(sIdExpAntecedente)

                'Datos colegiados asociados a los expedientes
                miDT = Me.GetExpedienteColegiadosFirmantesFunciones(iIdExpediente_Antecedente).Tables(0).Copy
                ' The copy is renamed because a table named Colegiados is already in the set, and
                ' a DataSet rejects two tables with the same name. The copy itself is needed
                ' because a DataTable can belong to only one DataSet.
                miDT.TableName = TABLA_COLEGIADOS_ANTECEDENTE
                myDataSetLibroOrdenes.Tables.Add(miDT)

                'Datos Encargantes expedientes
                miDT = Me.GetExpedienteEncargantesPorDocumento(iIdExpediente_Antecedente).Tables(0).Copy
                ' The copy is renamed for the same reason, since Encargantes is already in the
                ' set.
                miDT.TableName = TABLA_ENCARGANTES_ANTECEDENTE
                myDataSetLibroOrdenes.Tables.Add(miDT)
            End If

            Return myDataSetLibroOrdenes

        Catch Exc As LogSavedException
            Throw Exc

        Catch Exc As Exception
            LogServer.SaveErrorInLogFile(Exc)
            Throw New LogSavedException()

        Finally
            myCmd = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Obtiene el código de expediente antecedente.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente.</param>
    ''' <returns>Código del expediente antecedente.</returns>
    Private Function GetExpedienteAntecedente(ByVal iIdExpediente As Integer) As String
        ' Returns the antecedent's code, not its id.
        Dim myCmd As IDbCommand
        Try
            myCmd = Consultas.dbCmdSelectExpedienteAntecedente(iIdExpediente)
            Dim res As Object = Database.Item("DBCentral").GetScalarFromQuery(myCmd)
            ' Both a missing row and a NULL column give "", never Nothing, so the caller can call
            ' Trim on the result directly.
            If (Not res Is Nothing AndAlso Not res Is DBNull.Value) Then
                Return CType(res, String)
            Else
                Return ""
            End If

        Catch Exc As LogSavedException
            Throw Exc

        Catch Exc As Exception
            LogServer.SaveErrorInLogFile(Exc)
            Throw New LogSavedException()

        Finally
            myCmd = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Método que obtiene los componentes que tienen firmado un trabajo profesional,
    ''' las funciones que han realizado en este Trabajo Profesional, y las direcciones
    ''' y nombres del Colegio al que pertenecen estos componentes
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador de la solicitud</param>
    ''' <returns>Un dataset con los datos</returns>
    Private Function GetExpedienteColegiadosFirmantesFunciones(ByVal iIdExpediente As Integer) As System.Data.DataSet
        ' Returns a new DataSet holding a single table named Colegiados. The caller takes
        ' Tables(0) and copies it.
        Dim myDataSet As System.Data.DataSet
        Dim myCmd As System.Data.IDbCommand

        Try
            myDataSet = New System.Data.DataSet()

            'Obtengo los datos de los visados del expediente (proyectos y trabajos profesionales)
            myCmd = Consultas.dbCmdSelectColegiadosFirmantesFuncionesDeExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(myCmd, myDataSet, TABLA_COLEGIADOS)

            Return myDataSet

        Catch Exc As LogSavedException
            Throw Exc

        Catch Exc As Exception
            LogServer.SaveErrorInLogFile(Exc)
            Throw New LogSavedException()

        Finally
            ' myCmd is still Nothing if building the command failed, hence the check before
            ' Dispose.
            If Not (myCmd Is Nothing) Then
                myCmd.Dispose()
                myCmd = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Método que devuelve un DataSet con los encargante.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <returns>DataSet</returns>    
    Private Function GetExpedienteEncargantesPorDocumento(ByVal iIdExpediente As Integer) As System.Data.DataSet
        ' Same shape as the method above, with a single table named Encargantes.
        Dim myDataSet As System.Data.DataSet
        Dim myCmd As System.Data.IDbCommand

        Try
            myDataSet = New System.Data.DataSet()
            myCmd = Consultas.dbCmdSelectEncargantesDeExpedientePorDocumento(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(myCmd, myDataSet, TABLA_ENCARGANTES)

            Return myDataSet

        Catch Exc As LogSavedException
            Throw Exc

        Catch Exc As Exception
            LogServer.SaveErrorInLogFile(Exc)
            Throw New LogSavedException()

        Finally
            If Not (myCmd Is Nothing) Then
                myCmd.Dispose()
                myCmd = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Genera el fichero XML con los datos como un arraybyte
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iIdOrden">Identificador del libro de ordenes</param>
    ''' <returns>Array de bytes con el fichero XML generado</returns>
    Private Function GenerarArchivoLibroOrdenes(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdOrden As Integer, _
                                                ByVal dSetDatos As DataSet, _
                                                ByVal bBorrador As Boolean) As Byte()
        ' Writes the report data to a temporary XML file and renders it with the configured
        ' template. The generator is given file paths, not the XML string.
        Dim frGenerator As OfficeReport = New OfficeReport()
        Dim oXmlDoc As XmlDocument
        Dim sFileXML As String = Nothing
        Try

            Dim sXML As String = GetXmlDatosLibroOrdenes(iIdExpediente, iIdDocumento, iIdOrden, dSetDatos, bBorrador)

            ' For expediente 1234 this gives LibroOrdenes_1234_<ticks>.xml in the configured
            ' temporary directory. The tick count separates repeated generations for the same
            ' expediente.
            sFileXML = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectorioTemporalGeneracionInformes") & "\LibroOrdenes_" & iIdExpediente.ToString & "_" & System.DateTime.Now.Ticks.ToString & ".xml"

            oXmlDoc = New XmlDocument()
            ' LoadXml parses the string first, so malformed XML throws before any file is written.
            oXmlDoc.LoadXml(sXML)
            oXmlDoc.Save(sFileXML)

            'Obtenemos el arraybyte del PDF generado por el report
            Dim sPlantillaLibroOrdenes As String = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillaLibroOrdenes")

            Dim arrByteFichero() As Byte
            arrByteFichero = frGenerator.oGetBytesInformeXslFo(sFileXML, sPlantillaLibroOrdenes)

            ' An empty result is only logged, and Nothing or an empty array is still returned, so
            ' callers must check the length.
            If (arrByteFichero Is Nothing OrElse _
                arrByteFichero.Length = 0) Then
                LogServer.SaveErrorInLogFile("No se creó " & sFileXML & ". Contenido vacío o longitud cero tras generar pdf")
            End If

            Return arrByteFichero

        Catch myExc As LogSavedException
            Throw myExc

        Catch myExc As Exception
            LogServer.SaveErrorInLogFile(myExc)
            Throw New LogSavedException()

        Finally
            frGenerator = Nothing
            oXmlDoc = Nothing
            Try
                If Not sFileXML Is Nothing AndAlso System.IO.File.Exists(sFileXML) Then
                    System.IO.File.Delete(sFileXML)
                End If
            Catch exDel As Exception
                LogServer.SaveErrorInLogFile(exDel)
            End Try

        End Try

    End Function

    ''' <summary>
    ''' Este método inserta el libro de orden de un determinado expediente
    ''' </summary>
    ''' <param name="dbTrans">La transacción</param>
    ''' <param name="iIdExpediente">Identificación del Expediente</param>
    ''' <param name="iIdDocumento">IDentifiacdor del documento</param>
    ''' <param name="iNumOrdenLO">NUmeración de la orden en el libro físico general de Servicios jurídicos</param>
    ''' <param name="iNumOrdenLOActivos">Numeración de la orden en el libro físico general actualizado de Servicios jurídicos</param>
    ''' <param name="sCodigoBase">Codigo base del LibroOrdenes (iclaexpediente)</param>
    ''' <param name="iEstado">Estado actual del libro de orden</param>
    ''' <param name="dSetDatos">Conjunto d edatos de los datos adicionales para la ejecución</param>
    ''' <param name="sUsuario">Usuario conectado que ejecuta el código (Para la auditoría</param>
    Private Function InsertarLibroOrdenes(ByVal dbTrans As IDbTransaction, _
                                          ByVal iIdExpediente As Integer, _
                                           ByVal iIdDocumento As Integer, _
                                           ByVal iNumOrdenLO As Integer, _
                                           ByVal iNumOrdenLOActivos As Integer, _
                                           ByVal sCodigoBase As String, _
                                           ByVal dSetDatos As DataSet, _
                                           ByVal iEstado As ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes, _
                                           ByVal iIdTipoFormato As Integer, _
                                           ByVal sUsuario As String) As Integer

        ' Inserts one order row built from dSetDatos and returns its new id. When dSetDatos is
        ' Nothing it returns -1 without touching the database.
        Dim myCmd As IDbCommand
        Dim rw As DataRow
        Dim strNombre As String
        Dim strArquitectoDireccionObra As String
        Dim strArquitectoEjecucionObra As String
        Dim strArquitectoConstructor As String
        Dim strArquitectoCoordinadorSS As String
        Dim strProyectista As String
        Dim strMotivoSolicitud As String
        Dim bPrimero As Boolean
        Dim iIdVisado As Integer
        Dim iOrdenAnuaLibroOrdenes As Integer

        Try

            If Not (dSetDatos Is Nothing) Then

                'Obtengos las personas relacionadas con el expediente separándolas mediante un " | ":
                'Para ello itero por las distintas tablas según el cargo

                'Informacion a obtener de las personas relacionadas con el tipo de intervencion en el debut
                strArquitectoDireccionObra = ""
                ' Every party string starts empty, so a missing or empty table yields "" for that
                ' role.
                strArquitectoEjecucionObra = ""
                strNombre = ""
                strArquitectoConstructor = ""
                strArquitectoCoordinadorSS = ""
                strProyectista = ""

                'Arquitecto / Promotor / Calificador
                'Si el promotor ES UBICUO funciona como una tabla normal, el DataSet lo utiliza como tres diferentes,
                'según el tipo de promotor. Esta casuística está contemplada
                If Not (dSetDatos.Tables("Promotores") Is Nothing) Then
                    If dSetDatos.Tables("Promotores").Rows.Count > 0 Then
                        ' Names are joined in row order with " | ". For example, rows A and B give
                        ' "A | B". bPrimero is reset for each table, so no leading separator
                        ' appears.
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("Promotores").Rows
                            If bPrimero = True Then
                                ' The first row's Nombre goes through CType to String, so it must
                                ' not be DBNull.
                                strNombre = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strNombre &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If


                'Arquitecto / Director de obra
                If Not (dSetDatos.Tables("DirectoresObra") Is Nothing) Then
                    If dSetDatos.Tables("DirectoresObra").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("DirectoresObra").Rows
                            If bPrimero = True Then
                                strArquitectoDireccionObra = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strArquitectoDireccionObra &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If

                'Arquitecto / Directorio de Ejecucion de obra
                If Not (dSetDatos.Tables("DirectoresEjecucion") Is Nothing) Then
                    If dSetDatos.Tables("DirectoresEjecucion").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("DirectoresEjecucion").Rows
                            If bPrimero = True Then
                                strArquitectoEjecucionObra = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strArquitectoEjecucionObra &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If

                'Arquitecto / Constructor de obra
                If Not (dSetDatos.Tables("Constructores") Is Nothing) Then
                    If dSetDatos.Tables("Constructores").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("Constructores").Rows
                            If bPrimero = True Then
                                strArquitectoConstructor = rw(NOMBRE)
                                bPrimero = False
                            Else
                                strArquitectoConstructor &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If


                'Arquitecto / Coordinador de seguridad y salud de obra
                If Not (dSetDatos.Tables("CoordinadoresSS") Is Nothing) Then
                    If dSetDatos.Tables("CoordinadoresSS").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("CoordinadoresSS").Rows
                            If bPrimero = True Then
                                strArquitectoCoordinadorSS = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strArquitectoCoordinadorSS &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If

                'Proyectistas o invetier, etc...
                If Not (dSetDatos.Tables("Proyectistas") Is Nothing) Then
                    If dSetDatos.Tables("Proyectistas").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("Proyectistas").Rows
                            If bPrimero Then
                                strProyectista = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strProyectista &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If

                'Se obtiene el numero identificador del libro de ordenes
                iIdVisado = Generic.Databases.Database.Item("DBCentral").Sequences.GetNextSequence(28)

                'Se obtiene el numero anual del libro de ordenes
                iOrdenAnuaLibroOrdenes = ObtenerNumOrdAnualLOrdenes(dbTrans)

                'Se obtiene el motivo de la solicitud (tipo de actuacion).
                If dSetDatos.Tables("DatosObra") Is Nothing Then
                    strMotivoSolicitud = ""
                Else
                    ' Only the first row of DatosObra is read, here and in the insert below, and a
                    ' DBNull motive becomes "". A NULL Fecha_Inicio or Fecha_Licencia becomes
                    ' Nothing, which as a Date is DateTime.MinValue.
                    strMotivoSolicitud = CType(IIf(dSetDatos.Tables("DatosObra").Rows(0).Item("Motivo_Solicitud") Is DBNull.Value, "", dSetDatos.Tables("DatosObra").Rows(0).Item("Motivo_Solicitud")), String)
                End If

                'Se inserta el libro de ordenes
                myCmd = Consultas.dbCmdInsertLibroOrdenes(iIdExpediente, _
                                                iIdDocumento, _
                                                iIdVisado, _
                                                iOrdenAnuaLibroOrdenes, _
                                                iNumOrdenLO, _
                                                iNumOrdenLOActivos, _
                                                sCodigoBase, _
                                                CType(dSetDatos.Tables("DatosObra").Rows(0).Item("Descripcion"), String), _
                                                CType(IIf(dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha_Inicio") Is DBNull.Value, Nothing, dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha_Inicio")), Date), _
                                                CType(IIf(dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha_Licencia") Is DBNull.Value, Nothing, dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha_Licencia")), Date), _
                                                strArquitectoEjecucionObra, _
                                                strArquitectoConstructor, _
                                                strArquitectoDireccionObra, _
                                                strNombre, _
                                                strArquitectoCoordinadorSS, _
                                                strProyectista, _
                                                0, _
                                                iEstado, _
                                                iIdTipoFormato, _
                                                strMotivoSolicitud, _
                                                New Object() {sUsuario})

                ' Enlists the insert in the caller's transaction. The sequence request above was
                ' not given this transaction.
                myCmd.Transaction = dbTrans

                Database.Item("DBCentral").ExecuteQuery(myCmd)

            Else
                ' -1 tells the caller that no order was inserted.
                iIdVisado = -1
            End If

            Return iIdVisado

        Catch Exc As LogSavedException
            Throw Exc

        Catch Exc As Exception
            LogServer.SaveErrorInLogFile(Exc)
            Throw New LogSavedException()

        Finally
            myCmd = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Actualiza en el libro de ordenes la información de los parrticipes en el expediente
    ''' </summary>
    ''' <param name="dbTrans">La transacción</param>
    ''' <param name="iIdExpediente">Identificación del Expediente</param>
    ''' <param name="iIdOrden">Identificación de la Orden</param>
    ''' <param name="dSetDatos">Conjunto d edatos de los datos adicionales para la ejecución</param>
    ''' <param name="sUsuario">Usuario conectado que ejecuta el código (Para la auditoría</param>
    Private Sub ActualizarLibroOrdenes(ByVal dbTrans As IDbTransaction, _
                                        ByVal iIdExpediente As Integer, _
                                        ByVal iIdOrden As Integer, _
                                        ByVal dSetDatos As DataSet, _
                                        ByVal sUsuario As String)
        ' Rewrites the parties, dates and motive of an existing order. Unlike the insert, it does
        ' not read Descripcion and does not draw a new id.
        Dim myCmd As IDbCommand
        Dim rw As DataRow
        Dim strNombre As String
        Dim strArquitectoDireccionObra As String
        Dim strArquitectoEjecucionObra As String
        Dim strArquitectoConstructor As String
        Dim strArquitectoCoordinadorSS As String
        Dim strProyectista As String
        Dim strMotivoSolicitud As String
        Dim bPrimero As Boolean


        Try
            ' With no dSetDatos, the method does nothing.
            If Not (dSetDatos Is Nothing) Then

                'Obtengos las personas relacionadas con el expediente separándolas mediante un " | ":
                'Para ello itero por las distintas tablas según el cargo

                'Informacion a obtener de las personas relacionadas con el tipo de intervencion en el debut
                strArquitectoDireccionObra = ""
                strArquitectoEjecucionObra = ""
                ' Same per-role " | " joining as in InsertarLibroOrdenes, so inserted and updated
                ' rows share one format. Change both places together.
                strNombre = ""
                strArquitectoConstructor = ""
                strArquitectoCoordinadorSS = ""
                strProyectista = ""

                'Arquitecto / Promotor / Calificador
                'Si el promotor ES UBICUO funciona como una tabla normal, el DataSet lo utiliza como tres diferentes,
                'según el tipo de promotor. Esta casuística está contemplada
                If Not (dSetDatos.Tables("Promotores") Is Nothing) Then
                    If dSetDatos.Tables("Promotores").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("Promotores").Rows
                            If bPrimero = True Then
                                strNombre = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strNombre &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If

                'Arquitecto / Director de obra
                If Not (dSetDatos.Tables("DirectoresObra") Is Nothing) Then
                    If dSetDatos.Tables("DirectoresObra").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("DirectoresObra").Rows
                            If bPrimero = True Then
                                strArquitectoDireccionObra = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strArquitectoDireccionObra &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If

                'Arquitecto / Directorio de Ejecucion de obra
                If Not (dSetDatos.Tables("DirectoresEjecucion") Is Nothing) Then
                    If dSetDatos.Tables("DirectoresEjecucion").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("DirectoresEjecucion").Rows
                            If bPrimero = True Then
                                strArquitectoEjecucionObra = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strArquitectoEjecucionObra &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If

                'Arquitecto / Constructor de obra
                If Not (dSetDatos.Tables("Constructores") Is Nothing) Then
                    If dSetDatos.Tables("Constructores").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("Constructores").Rows
                            If bPrimero = True Then
                                strArquitectoConstructor = rw(NOMBRE)
                                bPrimero = False
                            Else
                                strArquitectoConstructor &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If


                'Arquitecto / Coordinador de seguridad y salud de obra
                If Not (dSetDatos.Tables("CoordinadoresSS") Is Nothing) Then
                    If dSetDatos.Tables("CoordinadoresSS").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("CoordinadoresSS").Rows
                            If bPrimero = True Then
                                strArquitectoCoordinadorSS = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strArquitectoCoordinadorSS &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If


                'Proyectistas o invetier, etc...
                If Not (dSetDatos.Tables("Proyectistas") Is Nothing) Then
                    If dSetDatos.Tables("Proyectistas").Rows.Count > 0 Then
                        bPrimero = True
                        For Each rw In dSetDatos.Tables("Proyectistas").Rows
                            If bPrimero = True Then
                                strProyectista = CType(rw(NOMBRE), String)
                                bPrimero = False
                            Else
                                strProyectista &= " | " & rw(NOMBRE)
                            End If
                        Next
                    End If
                End If


                'Motivo de la solicitud
                If dSetDatos.Tables("DatosObra") Is Nothing Then
                    strMotivoSolicitud = ""
                Else
                    ' DatosObra must hold at least one row, and only the first is used. A NULL
                    ' Fecha_Inicio or Fecha_Licencia becomes Nothing, which as a Date is
                    ' DateTime.MinValue.
                    strMotivoSolicitud = CType(IIf(dSetDatos.Tables("DatosObra").Rows(0).Item("Motivo_Solicitud") Is DBNull.Value, "", dSetDatos.Tables("DatosObra").Rows(0).Item("Motivo_Solicitud")), String)
                End If

                'Se modifica el libro de ordenes con los partes actuales
                myCmd = Consultas.dbCmdUpdatelibroOrdenes(iIdExpediente, _
                                                iIdOrden, _
                                                CType(IIf(dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha_Inicio") Is DBNull.Value, Nothing, dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha_Inicio")), Date), _
                                                CType(IIf(dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha_Licencia") Is DBNull.Value, Nothing, dSetDatos.Tables("DatosObra").Rows(0).Item("Fecha_Licencia")), Date), _
                                                strArquitectoEjecucionObra, _
                                                strArquitectoConstructor, _
                                                strArquitectoDireccionObra, _
                                                strNombre, _
                                                strArquitectoCoordinadorSS, _
                                                strProyectista, _
                                                strMotivoSolicitud, _
                                                New Object() {sUsuario})

                ' dbTrans is Nothing when this is called from ModificarDatosLibroOrdenes, so the
                ' update then runs on its own.
                myCmd.Transaction = dbTrans

                Database.Item("DBCentral").ExecuteQuery(myCmd)
            End If
        Catch Exc As LogSavedException
            Throw Exc

        Catch Exc As Exception
            LogServer.SaveErrorInLogFile(Exc)
            Throw New LogSavedException()

        Finally
            myCmd = Nothing
        End Try
    End Sub


#End Region 'Métodos Libro de Órdenes

End Class
