Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.ServiceComponents

''' <summary>
''' The member lookups the document registry (RegistroDocumental) makes: NIF, member numbers of an
''' entity, the earlier number of a renumbered member, sanctions, habilitation, and the consolidated
''' registry's date. No file holds them, so they are written from their callers over Consultas.
''' </summary>
Partial Public Class Arquitecto

    Private Const TABLA_COLEGIADO As String = "colegiado"

    ''' <summary>The NIF of the member's entity.</summary>
    Public Function GetNifFromIdColegiado(ByVal iIdColegiado As Integer) As String
        Try
            Return New Entidad().GetNifDeEntidad(GetIdEntidadFromIdColegiado(iIdColegiado))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdColegiado)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>Every member row of the entity (a person renumbered, or a firm, has several), in table "colegiado".</summary>
    Public Function GetIdColegiadosFromIdEntidad(ByVal iIdEntidad As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing
        Dim dSet As New DataSet
        Try
            dbCmd = Consultas.dbCmdSelectColegiadoIdentidad(iIdEntidad)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_COLEGIADO)
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The entity's member rows; an entity without any is an error unless bSinColegiadosPermitido.
    ''' </summary>
    Public Function GetIdsColegiadoFromIdEntidad(ByVal iIdEntidad As Integer, ByVal bSinColegiadosPermitido As Boolean) As DataTable
        Dim dTable As DataTable = GetIdColegiadosFromIdEntidad(iIdEntidad).Tables(TABLA_COLEGIADO)
        If dTable.Rows.Count = 0 AndAlso Not bSinColegiadosPermitido Then
            LogServer.SaveErrorInLogFile(New BusinessException("La entidad no tiene colegiados."), iIdEntidad)
            Throw New LogSavedException()
        End If
        Return dTable
    End Function

    ''' <summary>
    ''' The number a renumbered member had before (the row whose current number is this one), or 0.
    ''' </summary>
    Public Function GetIdColegiadoAnteriorFromIdColegiado(ByVal iIdColegiado As Integer) As Integer
        Dim dbCmd As IDbCommand = Nothing
        Dim dbParam As IDbDataParameter
        Dim oAnterior As Object
        Try
            dbCmd = Database("DBCentral").NewCommand()
            dbParam = dbCmd.CreateParameter()
            dbParam.ParameterName = "@IdColegiado"
            dbParam.Value = iIdColegiado
            dbCmd.Parameters.Add(dbParam)
            Dim sMarca As String = If(Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB, "?", "@IdColegiado")
            ' Jet's parameters go by position, so the value is given once per mark.
            If sMarca = "?" Then
                dbParam = dbCmd.CreateParameter()
                dbParam.ParameterName = "@IdColegiado2"
                dbParam.Value = iIdColegiado
                dbCmd.Parameters.Add(dbParam)
            End If
            dbCmd.CommandText = "SELECT MAX(id_colegiado) FROM arq_colegiados WHERE id_colegiado_actual = " & sMarca & " AND id_colegiado <> " & sMarca
            oAnterior = Database("DBCentral").GetScalarFromQuery(dbCmd)
            If oAnterior Is Nothing OrElse IsDBNull(oAnterior) Then Return 0
            Return CInt(oAnterior)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdColegiado)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>The sanctions in force today.</summary>
    Public Function GetColegiadoSanciones(ByVal iIdColegiado As Integer) As DataTable
        Dim dbCmd As IDbCommand = Nothing
        Dim dSet As New DataSet
        Try
            dbCmd = Consultas.dbCmdSelectSancionesArq(iIdColegiado, Now)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Sanciones")
            Return dSet.Tables("Sanciones")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdColegiado)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>True when the member's habilitation in force is Habilitado.</summary>
    Public Function DameHabilitacionColegiado(ByVal iIdColegiado As Integer) As Boolean
        Return DameTipoHabilitadoVigente(iIdColegiado) = TiposHabilitados.Habilitado
    End Function

    ''' <summary>
    ''' The date the consolidated registry of habilitated architects last updated this NIF, as its web
    ''' service (IXMEVIO.WScscae) gives it.
    ''' </summary>
    Public Function sDameFechaDeActualizacionRegistroDeArquitectoHabilitado(ByVal sNif As String) As String
        Try
            Return New IXMEVIO.WScscae().DameFechaDeActualizacionRegistroDeArquitectoHabilitado(sNif)
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNif)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>The firm's partners: those in force today when bVigentes, otherwise every one it had.</summary>
    Public Function GetColegiadosDeSociedad(ByVal iIdColegiado As Integer, ByVal bVigentes As Boolean) As DataTable
        If bVigentes Then Return GetColegiadosDeSociedad(iIdColegiado, Now)
        Return GetColegiadosDeSociedad(iIdColegiado)
    End Function

    ''' <summary>The member's firms: only those it is a partner of today when bVigentes.</summary>
    Public Function GetSociedadesDeColegiado(ByVal iIdColegiado As Integer, ByVal bVigentes As Boolean) As DataTable
        Dim dtSociedades As DataTable = GetSociedadesDeColegiado(iIdColegiado)
        If bVigentes Then
            For Each drSociedad As DataRow In dtSociedades.Select()
                If GetColegiadosDeSociedad(CInt(drSociedad("id_colegiado")), Now).Select("id_colegiado = " & iIdColegiado).Length = 0 Then drSociedad.Delete()
            Next
            dtSociedades.AcceptChanges()
        End If
        Return dtSociedades
    End Function

End Class
