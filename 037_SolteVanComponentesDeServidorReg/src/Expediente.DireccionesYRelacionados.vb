' Reads and writes data about an expediente in the "DBCentral" database: its addresses with their
' georeferences, the municipio and entidad of its situation, document phases, incidence numbers
' and ids, related expedientes, and the data used for notices through IAvisable. Each method gets
' its command from Consultas, runs it through Database.Item("DBCentral") and turns the result into
' a DataSet, a scalar or a flag. All public methods share one error path: a LogSavedException
' passes up unchanged, and any other exception is written to the log file and replaced by a new
' LogSavedException, so each error is logged once however many of these methods it crosses. The
' shorter overloads of ExisteExpedienteFromCodigo and DameDatosParaAviso only fill in defaults and
' call the fullest form.
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Databases
Imports System.Data.OleDb
Imports Generic.Log.Server
Imports System.Web.HttpContext
Imports Generic
Imports Generic.Auxiliares
Imports Generic.Log
Imports Generic.ServiceComponents


Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable


    ''' <summary>
    ''' Loads the expediente's addresses for the given language into a new DataSet. It adds a
    ''' Georeferencia column, fills it with one scalar query per address row keyed on Id_Domicilio,
    ''' and then drops Id_Domicilio. The finished table is returned, and a copy also replaces any
    ''' table of the same name in the caller's dSet, which must not be Nothing.
    ''' </summary>
    Public Function GetDireccionesExpediente(ByVal iIdExpediente As Integer, ByRef dSet As DataSet, ByVal iIdioma As Integer) As DataSet
        ' Declared outside the Try so that Finally can dispose the address command even when the
        ' query fails.
        Dim dbCmdSelect As IDbCommand
        Try


            Dim dtb As New DataSet

            dbCmdSelect = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExpediente, iIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtb, TABLA_DIRECCIONES)

            'ahora vamos a obtener la georeferencia
            dtb.Tables(TABLA_DIRECCIONES).Columns.Add("Georeferencia")
            For Each oFila As DataRow In dtb.Tables(TABLA_DIRECCIONES).Rows

                ' One extra round trip per address, so the cost grows with the number of addresses
                ' the expediente has.
                Dim dbcmdgeorefencia As IDbCommand = ComponentesDeServidor.Consultas.dbCmdSelectGeoreferencias(CInt(oFila("Id_Domicilio")))
                Dim georefencia As String = CStr(Database.Item("DBCentral").GetScalarFromQuery(dbcmdgeorefencia))
                ' A Nothing result is stored as an empty string, so every row ends with a
                ' Georeferencia value.
                oFila("Georeferencia") = IIf(georefencia Is Nothing, "", georefencia)

            Next
            ' Removed only after the loop, because each georeference lookup reads this column.
            dtb.Tables(TABLA_DIRECCIONES).Columns.Remove("Id_Domicilio")

            ' Removing the old table first avoids a duplicate-name error when the fresh copy is
            ' added.
            If dSet.Tables(TABLA_DIRECCIONES) IsNot Nothing Then dSet.Tables.Remove(TABLA_DIRECCIONES)
            ' Copy is needed because a DataTable can belong to only one DataSet, and this one is
            ' still owned by dtb, which is returned.
            dSet.Tables.Add(dtb.Tables(TABLA_DIRECCIONES).Copy())

            Return dtb

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the entidad of the municipio in the expediente's first situation row, or -1 when
    ''' there is no row or the entidad lookup throws. Errors in that second lookup are swallowed,
    ''' while errors in the address query are logged and rethrown.
    ''' </summary>
    Public Function GetIdEntidadMunicipioDeExpediente(ByVal iIdExpediente As Integer) As Integer
        Try

            Dim iIdEntidad As Integer = -1
            Dim dSet As New DataSet
            Dim dbCmdSelect As IDbCommand
            ' Uses the same address query as GetDireccionesExpediente, with the language argument
            ' fixed at 2, and reads only its first row.
            dbCmdSelect = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExpediente, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, "SituacionExpediente")
            If dSet.Tables("SituacionExpediente").Rows.Count > 0 Then
                Dim iIdMunicipio As Integer = CInt(dSet.Tables("SituacionExpediente").Rows(0).Item("id_municipio"))
                'aqui hay que sacar el Id_entidad
                dbCmdSelect = ComponentesDeServidor.Consultas.dbCmdSelectIdEntidadFromIdAreaDeMunicipio(iIdMunicipio)
                ' The id_entidad written into this local table is not returned; only iIdEntidad
                ' leaves the method.
                If Not dSet.Tables("SituacionExpediente").Columns.Contains("Id_entidad") Then
                    dSet.Tables("SituacionExpediente").Columns.Add("Id_entidad")
                End If
                dSet.Tables("SituacionExpediente").Rows(0).Item("id_entidad") = -1
                Try
                    ' If the scalar comes back as Nothing, CInt turns it into 0, so the method
                    ' returns 0 rather than -1. Only an exception here keeps the initial -1.
                    iIdEntidad = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect))
                    dSet.Tables("SituacionExpediente").Rows(0).Item("id_entidad") = iIdEntidad
                Catch exSc As System.Exception
                    Dim ex As System.Exception = exSc
                End Try
            End If
            Return iIdEntidad

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Despite its name, returns the id_municipio of the first situation row, or 0 when the
    ''' expediente has no address row. A DBNull id_municipio makes CInt throw, and that error is
    ''' logged and rethrown.
    ''' </summary>
    Friend Function GetIdAreaMunicipioDeExpediente(ByVal iIdExpediente As Integer) As Integer
        Try

            Dim iIdMunicipio As Integer = 0
            Dim dSet As New DataSet
            Dim dbCmdSelect As IDbCommand
            dbCmdSelect = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExpediente, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, "SituacionExpediente")
            If dSet.Tables("SituacionExpediente").Rows.Count > 0 Then
                iIdMunicipio = CInt(dSet.Tables("SituacionExpediente").Rows(0).Item("id_municipio"))

            End If
            Return iIdMunicipio

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the municipio name of the first situation row, or an empty string when there is
    ''' none. A DBNull name makes CStr throw, and that error goes through the usual logging path.
    ''' </summary>
    Friend Function GetMunicipioDeExpediente(ByVal iIdExpediente As Integer) As String
        Try

            Dim sMunicipio As String = ""
            Dim dSet As New DataSet
            Dim dbCmdSelect As IDbCommand
            dbCmdSelect = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExpediente, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, "SituacionExpediente")
            If dSet.Tables("SituacionExpediente").Rows.Count > 0 Then
                sMunicipio = CStr(dSet.Tables("SituacionExpediente").Rows(0).Item("municipio"))

            End If
            Return sMunicipio

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Loads the document phases of the expediente into the TABLA_FASES table. Note that Consultas
    ''' takes the language first and the expediente second.
    ''' </summary>
    Public Function ObtenerFasesDeDocumentos(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As DataSet

        Try

            Dim dSet As New DataSet

            Dim dbCmdSelect As System.Data.IDbCommand

            dbCmdSelect = Consultas.dbCmdSelectFasesDocumento(iIdioma, iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, TABLA_FASES)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Runs the numbering query without a transaction. The overload below attaches the caller's
    ''' transaction to the same query and applies the same rules.
    ''' </summary>
    Public Function ObtenerNumOrdAnualLincidencias() As Integer
        Try

            Dim dbCmdSelect As System.Data.IDbCommand
            Dim oObject As Object
            Dim iNumOrd As Integer
            dbCmdSelect = Consultas.dbCmdSelectSiguienteNumOrdAnualIncidencias
            oObject = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)

            ' When the query returns nothing, numbering starts at 1, or at -1 under
            ' TORNERA. The number is only computed here, not stored.
            If Not oObject Is Nothing Then
                ' With TORNERA set, numbering runs downwards. For example, a returned
                ' -3 gives -4, while normally a returned 41 gives 42.
                If Not Constantes.TORNERA Then
                    iNumOrd = CInt(oObject) + 1
                Else
                    iNumOrd = CInt(oObject) - 1
                End If
            Else
                If Not Constantes.TORNERA Then
                    iNumOrd = 1
                Else
                    iNumOrd = -1
                End If
            End If
            Return iNumOrd

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same numbering rules as the parameterless overload. Here the read runs under dbTrans, so it
    ''' sees what that transaction has already written.
    ''' </summary>
    Public Function ObtenerNumOrdAnualLincidencias(ByVal dbTrans As IDbTransaction) As Integer
        Dim oObject As Object
        Try

            Dim dbCmdSelect As System.Data.IDbCommand
            Dim iNumOrd As Integer
            dbCmdSelect = Consultas.dbCmdSelectSiguienteNumOrdAnualIncidencias
            ' Enlists the query in the caller's transaction. A Nothing dbTrans leaves the command
            ' without one.
            dbCmdSelect.Transaction = dbTrans
            oObject = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)

            If Not oObject Is Nothing Then
                If Not Constantes.TORNERA Then
                    iNumOrd = CInt(oObject) + 1
                Else
                    iNumOrd = CInt(oObject) - 1
                End If
            Else
                If Not Constantes.TORNERA Then
                    iNumOrd = 1
                Else
                    iNumOrd = -1
                End If
            End If
            Return iNumOrd

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oObject Is Nothing Then oObject = Nothing

        End Try
    End Function

    Public Function ObtenerIdIncidencia() As Integer
        Try
            ' Asks the DBCentral sequence facility for the next value of
            ' SECUENCIA_LIBRO_INCIDENCIAS. Unlike the ordinal above, it needs no previous rows.
            Dim iId As Integer = Database.Item("DBCentral").Sequences.GetNextSequence(SECUENCIA_LIBRO_INCIDENCIAS)
            Return iId

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#Region "AdicionaDocumentalRelaciones"
    ''' <summary>
    ''' Returns two tables: ExpedientesRelacionados, and the table that
    ''' Documento.DameDelegacionTramite builds for the same expediente. Tables.Add throws if that
    ''' table already belongs to another DataSet or its name clashes.
    ''' </summary>
    Public Function DameExpedientesRelacionados(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer) As System.Data.DataSet
        Dim dbCmdSelect As System.Data.IDbCommand
        Try
            dbCmdSelect = Consultas.dbCmdSelectExpedientesRelacionados(iIdExpediente, iIdioma)
            Dim dSet As New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, "ExpedientesRelacionados")
            Dim odocumento As New Documento()
            dSet.Tables.Add(odocumento.DameDelegacionTramite(iIdExpediente))
            Return dSet
        Catch eLog As LogSavedException
            Throw eLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
        End Try

    End Function


    ''' <summary>
    ''' Returns True only when exactly one row is deleted. A missing relation (0 rows), or more than
    ''' one row, gives False without raising an error.
    ''' </summary>
    Public Function EliminaExpedienteRelacionado(ByVal iIdExpediente As Integer, ByVal iIdExpRelacionado As Integer) As Boolean
        Dim dbCmdDelete As System.Data.IDbCommand
        Dim bRes As Boolean
        Try
            dbCmdDelete = Consultas.dbCmdDeleteExpedientesRelacionados(iIdExpediente, iIdExpRelacionado)
            Dim iRes As Integer = Database.Item("DBCentral").ExecuteQuery(dbCmdDelete)
            If iRes = 1 Then bRes = True

            Return bRes
        Catch eLog As LogSavedException
            Throw eLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Shortcut that treats the code as the estudio code, by passing True as bCodigoEstudio.
    ''' </summary>
    Public Function ExisteExpedienteFromCodigo(ByVal sCodigoEstudio As String) As Integer
        Try

            Return ExisteExpedienteFromCodigo(sCodigoEstudio, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Looks up an expediente id by code, where bCodigoEstudio selects which code column Consultas
    ''' matches. Returns -1 when no id comes back.
    ''' </summary>
    Public Function ExisteExpedienteFromCodigo(ByVal sCodigo As String, ByVal bCodigoEstudio As Boolean) As Integer
        Dim dbCmdSelect As IDbCommand
        Try
            dbCmdSelect = Consultas.dbCmdIdExpedienteFromCodigo(sCodigo, bCodigoEstudio)
            Dim oScalar As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelect)
            ' -1 is the not-found marker that callers receive in place of Nothing.
            If oScalar Is Nothing Then oScalar = -1
            Return CInt(oScalar)

        Catch eLog As LogSavedException
            Throw eLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Inserts a relation between two expedientes and returns True when exactly one row is
    ''' inserted. A unique key violation returns False without logging, so adding an existing
    ''' relation twice is reported as False rather than as an error.
    ''' </summary>
    Public Function CreaExpedienteRelacionado(ByVal iIdExpediente As Integer, ByVal iIdExpRelacionado As Integer, ByVal iIdTipoRelacion As Number, ByVal sObservaciones As String, ByVal sUsuario As String) As Boolean
        Dim dbCmdInsert As System.Data.IDbCommand
        Dim bRes As Boolean
        Try
            Try
                dbCmdInsert = Consultas.dbCmdInsertExpedientesRelacionados(iIdExpediente, iIdExpRelacionado, iIdTipoRelacion, sObservaciones, sUsuario)
                Dim iRes As Integer = Database.Item("DBCentral").ExecuteQuery(dbCmdInsert)
                If iRes = 1 Then bRes = True
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                ' The database provider decides whether this exception is a unique key violation,
                ' so the check does not depend on a specific server error code.
                If Database.Item("DBCentral").CheckErrorNumber(ex, DBProvider.ErrorTypes.UniqueKeyViolated) Then
                    bRes = False
                Else
                    LogServer.SaveErrorInLogFile(ex)
                    Throw New LogSavedException
                End If
            End Try
        Finally
        End Try
        Return bRes
    End Function
#End Region



#Region "IAvisable Members"

    ''' <summary>
    ''' Builds the notice data for one avisable object according to the series. Series 31 loads
    ''' documents of an expediente in tramite between two date strings. Series 42 loads an
    ''' authenticated copy. SerieA, SerieB and SerieC load the avisable document. Any other series
    ''' returns an empty DataSet.
    ''' </summary>
    Public Function DameDatosParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number, ByVal oValues() As Object) As System.Data.DataSet Implements IAvisable.DameDatosParaAviso

        Dim dbCmdSelect As IDbCommand
        Try
            Dim dSet As New Data.DataSet()

            Select Case iIdSerie.Value
                Case 31
                    ' oValues(0) and oValues(1) are passed as the two date bounds. Without values,
                    ' the range runs from a fixed literal start to today's short date in the
                    ' current culture.
                    If Not oValues Is Nothing Then
                        ObtenDataSetXMLDocumentosEnExpedienteEnTramite(dbTrans, iIdEntidad, dSet, iIdObjetoUnicoAvisable, CStr(oValues(0)), CStr(oValues(1)))
                    Else
                        ObtenDataSetXMLDocumentosEnExpedienteEnTramite(dbTrans, iIdEntidad, dSet, iIdObjetoUnicoAvisable, "01/01/2004", Now.ToShortDateString)
                    End If

                Case 42
                    ' Series 42 needs an integer and a byte from oValues. Without them, the
                    ' returned DataSet stays empty.
                    If Not oValues Is Nothing Then
                        ObtenDataSetXMLCopiaAutenticada(dbTrans, iIdEntidad, dSet, iIdObjetoUnicoAvisable, CInt(oValues(0)), CByte(oValues(1)))
                    End If
                Case ComponentesDeServidor.Constantes.ETipoSerie.SerieA, ComponentesDeServidor.Constantes.ETipoSerie.SerieB, ComponentesDeServidor.Constantes.ETipoSerie.SerieC
                    ' The reminders of the fees' accrual to the encargantes (AvisosRecordatorioEngine) carry
                    ' the avisable document, as the document's own accrual notice (series 10) does.
                    dbCmdSelect = Consultas.dbCmdSelectDocumentoAvisable(iIdObjetoUnicoAvisable)
                    ' dbTrans is optional here. With Nothing, the query runs outside any
                    ' transaction.
                    If Not dbTrans Is Nothing Then dbCmdSelect.Transaction = dbTrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, "Documento")
            End Select


            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' dbCmdSelect is set only in the SerieA/B/C branch, so for the other series there is
            ' nothing to dispose.
            If Not dbCmdSelect Is Nothing Then dbCmdSelect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Overload without values: for series 31 it uses the default date range, and for series 42 it
    ''' returns no data.
    ''' </summary>
    Public Function DameDatosParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number) As System.Data.DataSet Implements IAvisable.DameDatosParaAviso
        Try
            Return DameDatosParaAviso(dbTrans, iIdObjetoUnicoAvisable, iIdSerie, iIdEntidad, Nothing)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Overload with neither a transaction nor values, so every query runs outside any transaction.
    ''' </summary>
    Public Function DameDatosParaAviso(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number) As System.Data.DataSet Implements IAvisable.DameDatosParaAviso
        Try
            Return DameDatosParaAviso(Nothing, iIdObjetoUnicoAvisable, iIdSerie, iIdEntidad, Nothing)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Overload without a transaction; the values are passed through unchanged.
    ''' </summary>
    Public Function DameDatosParaAviso(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number, ByVal oValues() As Object) As System.Data.DataSet Implements IAvisable.DameDatosParaAviso
        Try
            Return DameDatosParaAviso(Nothing, iIdObjetoUnicoAvisable, iIdSerie, iIdEntidad, oValues)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns sUsuario unchanged. The transaction, object id and series play no part in the
    ''' result.
    ''' </summary>
    Public Function DameUsuarioParaAviso(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As ComponentesDeServidor.Constantes.ETipoSerie, ByVal sUsuario As String) As String Implements IAvisable.DameUsuarioParaAviso
        Try
            Dim sUsuarioMinisterio As String = sUsuario
            Return sUsuario

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region



End Class
