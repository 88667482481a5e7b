Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' The signatures the server stores: signed elements (elementos_firmados), their signatures by certificate
''' (instancias_firmas) and the newer ones by entity (instancias_nuevas_firmas). Written from the calls of the
''' registry components (RegistroDocumental) on the query builders of Consultas. Every write joins the
''' caller's transaction when one is given.
''' </summary>
Partial Public Class FirmaDigital

#Region "Elementos firmados"

    ''' <summary>A new signed element with its transformation; returns its id.</summary>
    Private Function InsertaElementoFirmado(ByVal iIdTransformacion As Integer, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction) As Integer
        Dim iIdElementoFirmado As Integer = Database.Item("DBCentral").Sequences.GetNextSequence(SECUENCIA_ELEMENTOS_FIRMADOS)
        If iIdTransformacion = -1 Then
            Ejecuta(Consultas.dbCmdInsertElementosFirmadosSinTransformacion(iIdElementoFirmado, oAuditValues), dbTrans)
        Else
            Ejecuta(Consultas.dbCmdInsertElementosFirmados(iIdElementoFirmado, iIdTransformacion, oAuditValues), dbTrans)
        End If
        Return iIdElementoFirmado
    End Function

    ''' <summary>A new signed element with no transformation; returns its id.</summary>
    Public Function GuardaElementoFirmadoSinTransformacion(ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction) As Integer
        Try
            Return InsertaElementoFirmado(-1, oAuditValues, dbTrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>A new signed element with no transformation, recorded under this user; returns its id.</summary>
    Public Function InsertarElementoFirmado(ByVal dbTrans As IDbTransaction, ByVal sUsuario As String) As Integer
        Return GuardaElementoFirmadoSinTransformacion(New Object() {sUsuario}, dbTrans)
    End Function

    ''' <summary>
    ''' Removes a signed element: its signatures by certificate, the files' link to it and the element itself.
    ''' </summary>
    Public Sub BorrarElementoFirmadoInstanciasFirmasArchivo(ByVal iIdElementoFirmado As Integer)
        Try
            Ejecuta(Consultas.dbCmdDeleteInstanciasFirmas(iIdElementoFirmado), Nothing)
            Ejecuta(Consultas.dbCmdDeleteElementoFirmadoArchivo(iIdElementoFirmado), Nothing)
            Ejecuta(Consultas.dbCmdDeleteElementosFirmados(iIdElementoFirmado), Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Firmas por certificado (instancias_firmas)"

    ''' <summary>Signs an element not signed yet: creates it (with the transformation) and stores the signature as the first one.</summary>
    Public Function GuardaFirmaDeElementoAunNoFirmado(ByVal iIdTransformacion As Integer, ByVal iIdCertificado As Integer, ByVal sFirma As String, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction) As Integer
        Dim iIdElementoFirmado As Integer
        Try
            iIdElementoFirmado = InsertaElementoFirmado(iIdTransformacion, oAuditValues, dbTrans)
            GuardaFirmaDigital(iIdElementoFirmado, iIdCertificado, 1, sFirma, oAuditValues, dbTrans)
            Return iIdElementoFirmado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdTransformacion, iIdCertificado)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>Signs an element not signed yet, with no transformation.</summary>
    Public Function GuardaFirmaDeElementoAunNoFirmado(ByVal iIdCertificado As Integer, ByVal sFirma As String, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction) As Integer
        Return GuardaFirmaDeElementoAunNoFirmado(-1, iIdCertificado, sFirma, oAuditValues, dbTrans)
    End Function

    ''' <summary>Stores the signature of this certificate on the element, in the place (id_orden) given.</summary>
    Public Sub GuardaFirmaDigital(ByVal iIdElementoFirmado As Integer, ByVal iIdCertificado As Integer, ByVal iOrden As Short, ByVal sFirma As String, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction)
        Try
            Ejecuta(Consultas.dbCmdInsertInstanciasFirmas(iIdElementoFirmado, iIdCertificado, iOrden, sFirma, oAuditValues), dbTrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdCertificado)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>Adds the signature of another certificate to a signed element, after its last one.</summary>
    Public Sub GuardaOtraFirmaSobreElementoFirmadoConOtroCertificado(ByVal iIdElementoFirmado As Integer, ByVal iIdCertificado As Integer, ByVal sFirma As String, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction)
        Dim dbCmd As IDbCommand = Nothing
        Dim oOrden As Object
        Try
            dbCmd = Consultas.dbCmdSelectOrdenFirma(iIdElementoFirmado)
            dbCmd.Transaction = dbTrans
            oOrden = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            GuardaFirmaDigital(iIdElementoFirmado, iIdCertificado, CShort(If(oOrden Is Nothing OrElse IsDBNull(oOrden), 0, CInt(oOrden)) + 1), sFirma, oAuditValues, dbTrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdCertificado)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>Replaces the signature this certificate made on the element.</summary>
    Public Sub ReemplazaFirmaDeElementoFirmado(ByVal iIdElementoFirmado As Integer, ByVal iIdCertificado As Integer, ByVal sFirma As String, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction)
        Try
            Ejecuta(Consultas.dbCmdUpdateInstanciasFirmas(iIdElementoFirmado, iIdCertificado, sFirma, AuditoriaUpdate(oAuditValues)), dbTrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdCertificado)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>True when this certificate has already signed the element (read in dbTrans when one is given).</summary>
    Public Function ElementoYaFirmadoPorCertificado(ByVal iIdElementoFirmado As Integer, ByVal iIdCertificado As Integer, Optional ByVal dbTrans As IDbTransaction = Nothing) As Boolean
        Dim dSet As New DataSet
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectInstanciasFirmas(iIdElementoFirmado, iIdCertificado)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Instancias_Firmas")
            Return dSet.Tables("Instancias_Firmas").Rows.Count > 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdCertificado)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' The signatures of a file: one row per signature, column 0 the certificate's id and column 1 the signature.
    ''' </summary>
    Public Function DameFirmasDeArchivo(ByVal iIdArchivo As Integer) As String(,)
        Dim dSet As New DataSet
        Dim asFirmas(,) As String
        Try
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectFirmasDeArchivo(iIdArchivo), dSet, "Firmas")
            ReDim asFirmas(dSet.Tables("Firmas").Rows.Count - 1, 1)
            For i As Integer = 0 To dSet.Tables("Firmas").Rows.Count - 1
                asFirmas(i, 0) = CStr(dSet.Tables("Firmas").Rows(i)("id_certificado"))
                asFirmas(i, 1) = CStr(dSet.Tables("Firmas").Rows(i)("firma"))
            Next
            Return asFirmas
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdArchivo)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>Flags this certificate's signatures of the element to be sent again to the clients.</summary>
    Public Sub ActualizaEnInstanciasFirmasElementoFirmadoParaEnvioForzado(ByVal dbTrans As IDbTransaction, ByVal iIdElementoFirmado As Integer, ByVal iIdCertificado As Integer)
        Try
            Ejecuta(Consultas.dbCmdUpdateInstanciasFirmasMarcarElementoFirmadoParaEnvioForzado(iIdElementoFirmado, iIdCertificado), dbTrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdCertificado)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Firmas por entidad (instancias_nuevas_firmas)"

    ''' <summary>
    ''' Signs an element not signed yet: creates it and stores the entity's signature (certificate data as read
    ''' from the file). Returns the element's id.
    ''' </summary>
    Public Function GuardaNuevaFirmaDeElementoAunNoFirmado(ByVal iIdEntidad As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal sNumeroSerie As String, ByVal dFechaFirma As DateTime, _
                                                           ByVal sNifEnArchivo As String, ByVal sNombreEnArchivo As String, ByVal sAutoridadCertificadoraEnArchivo As String, _
                                                           ByVal dtFechaInicioValidezCertificado As DateTime, ByVal dtFechaFinValidezCertificado As DateTime, _
                                                           ByVal iFirmaCertificacion As Integer, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction) As Integer
        Dim iIdElementoFirmado As Integer
        Try
            iIdElementoFirmado = InsertaElementoFirmado(-1, oAuditValues, dbTrans)
            GuardaNuevaFirmaDigital(iIdElementoFirmado, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, sNifEnArchivo, sNombreEnArchivo, _
                                    sAutoridadCertificadoraEnArchivo, dtFechaInicioValidezCertificado, dtFechaFinValidezCertificado, iFirmaCertificacion, oAuditValues, dbTrans)
            Return iIdElementoFirmado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad, sNumeroSerie)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>As the other overload, without the certificate's validity dates.</summary>
    Public Function GuardaNuevaFirmaDeElementoAunNoFirmado(ByVal iIdEntidad As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal sNumeroSerie As String, ByVal dFechaFirma As DateTime, _
                                                           ByVal sNifEnArchivo As String, ByVal sNombreEnArchivo As String, ByVal sAutoridadCertificadoraEnArchivo As String, _
                                                           ByVal iFirmaCertificacion As Integer, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction) As Integer
        Return GuardaNuevaFirmaDeElementoAunNoFirmado(iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, sNifEnArchivo, sNombreEnArchivo, _
                                                      sAutoridadCertificadoraEnArchivo, DateTime.MinValue, DateTime.MinValue, iFirmaCertificacion, oAuditValues, dbTrans)
    End Function

    ''' <summary>Stores the entity's signature on a signed element; one of that entity and date already there (a structure's save sends every signature again) is updated.</summary>
    Public Sub GuardaNuevaFirmaDigital(ByVal iIdElementoFirmado As Integer, ByVal iIdEntidad As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal sNumeroSerie As String, ByVal dFechaFirma As DateTime, _
                                       ByVal sNifEnArchivo As String, ByVal sNombreEnArchivo As String, ByVal sAutoridadCertificadoraEnArchivo As String, _
                                       ByVal dtFechaInicioValidezCertificado As DateTime, ByVal dtFechaFinValidezCertificado As DateTime, _
                                       ByVal iFirmaCertificacion As Integer, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction)
        Try
            Using dbCmd As IDbCommand = Consultas.dbCmdSelectHayInstanciaNuevaFirma(iIdElementoFirmado, iIdEntidad, dFechaFirma)
                dbCmd.Transaction = dbTrans
                If CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)) > 0 Then
                    Ejecuta(Consultas.dbCmdUpdateInstanciasNuevasFirmas(iIdElementoFirmado, iIdEntidad, dFechaFirma, iIdEntidadCertificadora, sNumeroSerie, AuditoriaUpdate(oAuditValues)), dbTrans)
                    Return
                End If
            End Using
            Ejecuta(Consultas.dbCmdInsertInstanciasNuevasFirmas(iIdElementoFirmado, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, sNifEnArchivo, sNombreEnArchivo, _
                                                                 sAutoridadCertificadoraEnArchivo, dtFechaInicioValidezCertificado, dtFechaFinValidezCertificado, iFirmaCertificacion, oAuditValues), dbTrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdEntidad, sNumeroSerie)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>Adds the signature of another entity or certificate to a signed element (no validity dates).</summary>
    Public Sub GuardaOtraFirmaNuevaSobreElementoFirmadoConOtroCertificado(ByVal iIdElementoFirmado As Integer, ByVal iIdEntidad As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal sNumeroSerie As String, ByVal dFechaFirma As DateTime, _
                                                                          ByVal sNifEnArchivo As String, ByVal sNombreEnArchivo As String, ByVal sAutoridadCertificadoraEnArchivo As String, _
                                                                          ByVal iFirmaCertificacion As Integer, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction)
        GuardaNuevaFirmaDigital(iIdElementoFirmado, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, sNifEnArchivo, sNombreEnArchivo, _
                                sAutoridadCertificadoraEnArchivo, DateTime.MinValue, DateTime.MinValue, iFirmaCertificacion, oAuditValues, dbTrans)
    End Sub

    ''' <summary>Stores the signature itself on the entity's signature of that date.</summary>
    Public Sub ActualizarNuevaFirmaDigitalFirma(ByVal iIdElementoFirmado As Integer, ByVal iIdEntidad As Integer, ByVal dFechaFirma As DateTime, ByVal sFirma As String, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction)
        Try
            Ejecuta(Consultas.dbCmdUpdateInstanciasNuevasFirmasFirma(iIdElementoFirmado, iIdEntidad, dFechaFirma, sFirma, AuditoriaUpdate(oAuditValues)), dbTrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdEntidad)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>Marks the entity's signature of that date as retained.</summary>
    Public Sub ActualizarNuevaFirmaDigitalRetencion(ByVal iIdElementoFirmado As Integer, ByVal iIdEntidad As Integer, ByVal dFechaFirma As DateTime, ByVal oAuditValues() As Object, ByVal dbTrans As IDbTransaction)
        Try
            Ejecuta(Consultas.dbCmdUpdateInstanciasNuevasFirmasRetencion(iIdElementoFirmado, iIdEntidad, dFechaFirma, AuditoriaUpdate(oAuditValues)), dbTrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdEntidad)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Closes (Fecha_Final = now) the element's signatures: those of the entity (-1: every entity) and of that
    ''' signing date (Date.MinValue: any date).
    ''' </summary>
    Public Sub ActualizarFechaFinalInstanciaFirma(ByVal iIdElementoFirmado As Integer, ByVal iIdEntidad As Integer, ByVal dFechaFirma As DateTime, ByVal oAuditValues() As Object)
        Try
            Ejecuta(Consultas.dbCmdUpdateFechaFinalInstanciasNuevasFirmas(iIdElementoFirmado, iIdEntidad, dFechaFirma, AuditoriaUpdate(oAuditValues)), Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdElementoFirmado, iIdEntidad)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>The file's signatures by entity still in force (no Fecha_Final).</summary>
    Public Function GetFirmasNuevasArchivo(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer) As DataTable
        Return LeeFirmas(Consultas.dbCmdSelectNuevasFirmasArchivo(iIdArchivo), dbTrans, iIdArchivo)
    End Function

    ''' <summary>All the file's signatures by entity, closed ones too.</summary>
    Public Function DameFirmasDeArchivoNuevasFirmas(ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer) As DataTable
        Return LeeFirmas(Consultas.dbCmdSelectFirmasDeArchivoNuevasFirmas(iIdArchivo), dbTrans, iIdArchivo)
    End Function

    ''' <summary>
    ''' Checks the signatures of the files to be approved (table Archivos): each file must be signed, and each
    ''' certificate whose validity is recorded must have been valid on the date the document came in. On the first
    ''' failure returns False and puts the reason in sErrores.
    ''' </summary>
    Public Function ComprobarFirmas(ByVal dSetArchivos As DataSet, ByVal dFechaEntrada As DateTime, ByRef sErrores As String) As Boolean
        Dim dtFirmas As DataTable
        Try
            For Each drArchivo As DataRow In dSetArchivos.Tables("Archivos").Rows
                dtFirmas = GetFirmasNuevasArchivo(Nothing, CInt(drArchivo("id_archivo")))
                If dtFirmas.Rows.Count = 0 Then
                    sErrores = " " & CStr(drArchivo("titulo")) & ": sin firma"
                    Return False
                End If
                For Each drFirma As DataRow In dtFirmas.Rows
                    If (Not IsDBNull(drFirma("Fecha_Inicio_Validez_Certificado")) AndAlso CDate(drFirma("Fecha_Inicio_Validez_Certificado")) > DateTime.MinValue AndAlso CDate(drFirma("Fecha_Inicio_Validez_Certificado")) > dFechaEntrada) OrElse _
                       (Not IsDBNull(drFirma("Fecha_Fin_Validez_Certificado")) AndAlso CDate(drFirma("Fecha_Fin_Validez_Certificado")) > DateTime.MinValue AndAlso CDate(drFirma("Fecha_Fin_Validez_Certificado")) < dFechaEntrada) Then
                        sErrores = " " & CStr(drArchivo("titulo")) & ": certificado " & CStr(drFirma("Numero_Serie")) & " no válido a fecha de entrada"
                        Return False
                    End If
                Next
            Next
            Return True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, dFechaEntrada)
            Throw New LogSavedException()
        End Try
    End Function

#End Region

    ''' <summary>Runs the command on DBCentral, in the transaction when one is given.</summary>
    Private Sub Ejecuta(ByVal dbCmd As IDbCommand, ByVal dbTrans As IDbTransaction)
        Try
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Finally
            dbCmd.Dispose()
        End Try
    End Sub

    Private Function LeeFirmas(ByVal dbCmd As IDbCommand, ByVal dbTrans As IDbTransaction, ByVal iIdArchivo As Integer) As DataTable
        Dim dSet As New DataSet
        Try
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Firmas")
            Return dSet.Tables("Firmas")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdArchivo)
            Throw New LogSavedException()
        Finally
            dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>The audit SET items for an update (empty when the tables carry no audit columns).</summary>
    Private Function AuditoriaUpdate(ByVal oAuditValues() As Object) As String
        If Not Audit.IsAuditColumnsPresent() Then Return " "
        Return Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues) & " "
    End Function

End Class
