' Works out which cached tables a client must refresh, and builds the SQL commands that read them
' from the DBCentral database. Each CompruebaTablas overload reads the server's
' Tipos_Ultimas_Modificaciones list and looks up each table in the client's copy of that list. If
' the client has no entry for a table, it gets a full read from dbCmdSelectTabla. If the server's
' date is later, it gets an incremental read from one of the dbCmdSelectValoresTablaModificados
' builders. All rows go into one new DataSet, with one table per refreshed name. Every builder
' checks the table name with CompruebaNombreTabla before putting it into SQL, and on any failure
' logs it and throws LogSavedException.
Imports System.Text
Imports Generic.Log
Imports Generic.Databases
Imports Generic.ServiceComponents

''' <summary>
''' Because it inherits MarshalByRefObject, remote callers use the instance by reference. It holds
''' no instance state, so calls don't depend on each other.
''' </summary>
Public Class CacheBDServidor
  Inherits MarshalByRefObject

#Region "Constantes"
  ''' <summary>
  ''' Full reads of datos_entidades_organismos keep only types 5 to 8. Incremental reads also keep
  ''' 11 and 16, so a row of type 16 arrives only through an incremental read.
  ''' </summary>
  Private Const TIPO_ORGANISMO_COLEGIO As Integer = 5
  Private Const TIPO_ORGANISMO_DELEGACION As Integer = 6
  Private Const TIPO_ORGANISMO_BANCO As Integer = 7
  Private Const TIPO_ORGANISMO_OFICINA_BANCARIA As Integer = 8
  Private Const TIPO_ORGANISMO_SOCIEDADES_COLECTIVAS As Integer = 11
  Private Const TIPO_ORGANISMO_ORGANISMOS_AUTONOMOS As Integer = 16
  Private Const TIPO_DOCUMENTOS_ATRIBUTOS As String = "Tipos_Documentos_Atributos"
  Private Const TIPO_DOCUMENTOS_ATRIBUTO_ITE As Integer = 4
  ''' <summary>
  ''' Matched without regard to case, either alone or with the "_idiomas" suffix. Rows of title type
  ''' 66 are dropped only in dbCmdSelectValoresTablaModificadosTorneRa.
  ''' </summary>
  Private Const TIPO_DOCUMENTOS_TITULOS_BAREMACION As String = "Tipos_Documentos_Titulos_Baremacion"
  Private Const ID_TIPO_DOCUMENTO_TITULOS_OTROS_SS As Integer = 66
  ''' <summary>
  ''' Used only by the TorneRa builder to drop search criterion 56 from the two criteria tables.
  ''' </summary>
  Private Const TIPO_ENTIDADES_CRITERIOS As String = "Tipos_Entidades_Criterios"
  Private Const ID_TIPO_CRITERIO_BUSQUEDA_EXPEDIENTE_CODIGO_ARCHIVO As Integer = 56
  Private Const ID_TIPO_ENTIDAD_BUSQUEDA_EXPEDIENTE As Integer = 1

  Private Const TIPO_CRITERIOS_ENTIDADES_BUSCABLES As String = "Tipos_Criterios_Entidades_Buscables"

  ''' <summary>
  ''' Compared without regard to case, so a server row named "CERTIFICADOS" also takes the
  ''' certificate branch.
  ''' </summary>
  Private Const TABLA_CERTIFICADOS As String = "Certificados"

#End Region

  ''' <summary>
  ''' dSet must hold a Tipos_Ultimas_Modificaciones table keyed on Id_Nombre_Tabla, because
  ''' Rows.Find needs a primary key. Tables that are unchanged, or whose dates are equal, are left
  ''' out of the result. When nothing changed, an empty DataSet is returned.
  ''' </summary>
  Public Function CompruebaTablas(ByVal dSet As System.Data.DataSet) As System.Data.DataSet

    Dim dbCmdSelectDatos As System.Data.IDbCommand = Nothing
    Dim cacheCambiadoRow As System.Data.DataRow
    Dim dsResultadoCambiadas As System.Data.DataSet

    Dim dsResult As System.Data.DataSet
    Dim cacheTablasCambiadas As System.Data.IDbCommand = Nothing
    Dim cacheTablasCambiadasRow As System.Data.DataRow

    Dim td As DataTable

    Try
      dsResult = New DataSet
      dsResultadoCambiadas = New DataSet

      ' Reads the server list into its own DataSet, so that it doesn't appear among the tables
      ' returned to the client.
      cacheTablasCambiadas = dbCmdSelectTabla("Tipos_Ultimas_Modificaciones")
      Database.Item("DBCentral").GetDataSetFromQuery(cacheTablasCambiadas, dsResultadoCambiadas, "Tipos_Ultimas_Modificaciones")

#If DEBUG Then
      Console.WriteLine("======> Tienen que ir los siguientes cachés, en el formato: <Nombre> <Fecha cambio>")
#End If
      For Each cacheTablasCambiadasRow In dsResultadoCambiadas.Tables("Tipos_Ultimas_Modificaciones").Rows
        ' Disposes the previous iteration's command first, because the Finally block only disposes
        ' whichever command is still held at the end.
        If Not dbCmdSelectDatos Is Nothing Then
          dbCmdSelectDatos.Dispose()
          dbCmdSelectDatos = Nothing
        End If
#If DEBUG Then
        Console.WriteLine("=======> " & cacheTablasCambiadasRow.Item("Id_Nombre_Tabla").ToString & " " & cacheTablasCambiadasRow.Item("Ultima_Modificacion").ToString)
#End If
        ' A result of Nothing means the client has never cached this table, so it gets the whole
        ' table.
        cacheCambiadoRow = dSet.Tables("Tipos_Ultimas_Modificaciones").Rows.Find(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"))
        If (cacheCambiadoRow Is Nothing) Then
          dbCmdSelectDatos = dbCmdSelectTabla(CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String))
          Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatos, dsResult, CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String), True, 0)
        ElseIf cacheTablasCambiadasRow.Item("Ultima_Modificacion") > cacheCambiadoRow.Item("Ultima_Modificacion") Then
          ' Certificados is never fetched by date. When it has changed, the whole filtered
          ' certificate set is reloaded. If TORNERA is set, changed certificates are
          ' not returned at all.
          If cacheTablasCambiadasRow.Item("Id_Nombre_Tabla").ToString.ToLower() <> TABLA_CERTIFICADOS.ToLower() Then
            ' Example: the client has 10:00 and the server has 10:05, so only rows with
            ' Ultima_Modificacion_Fecha after 10:00 are read. With equal dates the ElseIf is false
            ' and nothing is read.
            dbCmdSelectDatos = dbCmdSelectValoresTablaModificados(CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String), CType(cacheCambiadoRow.Item("Ultima_Modificacion"), Date))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatos, dsResult, CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String), True, 0)
          ElseIf Not Constantes.TORNERA Then

            dbCmdSelectDatos = dbCmdSelectCertificados()
            ' This call passes none of the extra arguments, unlike the other reads.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatos, dsResult, CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String))

            td = dsResult.Tables(TABLA_CERTIFICADOS)
            ' Sets Id_Certificado as the primary key of the returned certificate table, so its
            ' rows can be found by certificate id.
            td.PrimaryKey = New DataColumn() {td.Columns("Id_Certificado")}

          End If

        End If
      Next
      CompruebaTablas = dsResult

    Catch ex As Generic.Log.LogSavedException
      ' An exception that was already logged is passed on unchanged, so it is written to the log
      ' only once. Any other exception is logged below and replaced.
      Throw ex

    Catch ex As Exception

      Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
      Throw New Generic.Log.LogSavedException

    Finally
      ' Runs on success and on failure, so the last data command and the list command are always
      ' released.
      If Not dbCmdSelectDatos Is Nothing Then
        dbCmdSelectDatos.Dispose()
      End If
      If Not cacheTablasCambiadas Is Nothing Then
        cacheTablasCambiadas.Dispose()
      End If
    End Try
  End Function

  ''' <summary>
  ''' This works like the other overload, but it skips the tables listed in sTablasASaltarse and
  ''' uses the TorneRa filters for incremental reads.
  ''' </summary>
  Public Function CompruebaTablas(ByVal dSet As System.Data.DataSet, ByVal sTablasASaltarse() As String) As System.Data.DataSet

    ' sTablasASaltarse must be sorted with the default string comparer and hold upper-case names,
    ' because the lookup below is a binary search on the upper-cased table name. Certificados gets
    ' no special branch here.
    Dim dbCmdSelectDatos As System.Data.IDbCommand = Nothing
    Dim cacheCambiadoRow As System.Data.DataRow
    Dim dsResultadoCambiadas As System.Data.DataSet

    Dim dsResult As System.Data.DataSet
    Dim cacheTablasCambiadas As System.Data.IDbCommand = Nothing
    Dim cacheTablasCambiadasRow As System.Data.DataRow

    Try

      dsResult = New DataSet
      dsResultadoCambiadas = New DataSet

      cacheTablasCambiadas = dbCmdSelectTabla("Tipos_Ultimas_Modificaciones")
      Database.Item("DBCentral").GetDataSetFromQuery(cacheTablasCambiadas, dsResultadoCambiadas, "Tipos_Ultimas_Modificaciones")

#If DEBUG Then
      Console.WriteLine("======> Tienen que ir los siguientes cachés, en el formato: <Nombre> <Fecha cambio>")
#End If

      For Each cacheTablasCambiadasRow In dsResultadoCambiadas.Tables("Tipos_Ultimas_Modificaciones").Rows
        If Not dbCmdSelectDatos Is Nothing Then
          dbCmdSelectDatos.Dispose()
          dbCmdSelectDatos = Nothing
        End If
#If DEBUG Then
        Console.WriteLine("=======> " & cacheTablasCambiadasRow.Item("Id_Nombre_Tabla").ToString & " " & cacheTablasCambiadasRow.Item("Ultima_Modificacion").ToString)
#End If
        ' A negative result means the name is absent, so the table is processed. For example, with
        ' {"CERTIFICADOS", "PAISES"}, the table "Paises" becomes "PAISES", is found, and is
        ' skipped.
        If Array.BinarySearch(Of String)(sTablasASaltarse, cacheTablasCambiadasRow.Item("Id_Nombre_Tabla").ToString.ToUpper) < 0 Then

          cacheCambiadoRow = dSet.Tables("Tipos_Ultimas_Modificaciones").Rows.Find(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"))

          If Not cacheCambiadoRow Is Nothing Then

            Dim fechaUltimaModificacionCacheServidor As Date = CDate(cacheTablasCambiadasRow.Item("Ultima_Modificacion"))
            Dim fechaUltimaModificacionCacheCliente As Date = CDate(cacheCambiadoRow.Item("Ultima_Modificacion"))
            ' The incremental read happens only when Utilities.CompareDatesInSeconds returns a
            ' positive value for the server date against the client date.
            If Utilities.CompareDatesInSeconds(fechaUltimaModificacionCacheServidor, fechaUltimaModificacionCacheCliente) > 0 Then

              ' The client's own date is the lower bound, so rows changed after the client's last
              ' refresh are returned.
              dbCmdSelectDatos = dbCmdSelectValoresTablaModificadosTorneRa(CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String), fechaUltimaModificacionCacheCliente)
              Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatos, dsResult, CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String), True, 0)
            End If
          Else
            dbCmdSelectDatos = dbCmdSelectTabla(CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatos, dsResult, CType(cacheTablasCambiadasRow.Item("Id_Nombre_Tabla"), String), True, 0)
          End If
        End If
      Next

      Return dsResult

    Catch ex As Generic.Log.LogSavedException
      Throw ex

    Catch ex As Exception
      Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
      Throw New Generic.Log.LogSavedException

    Finally
      If Not dbCmdSelectDatos Is Nothing Then
        dbCmdSelectDatos.Dispose()
      End If
      If Not cacheTablasCambiadas Is Nothing Then
        cacheTablasCambiadas.Dispose()
      End If
    End Try
  End Function

  ''' <summary>
  ''' Accepts only word characters and dots, so "dbo.Tabla" passes but spaces, quotes or semicolons
  ''' raise ArgumentException before the name reaches SQL. This is thrown outside the callers' Try
  ''' blocks, so it is not logged there.
  ''' </summary>
  Private Shared Sub CompruebaNombreTabla(ByVal sTableName As String)
    If sTableName IsNot Nothing AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(sTableName, "^[\w\.]*$") Then
      Throw New ArgumentException("Nombre de tabla no válido.", "sTableName")
    End If
  End Sub

  ''' <summary>
  ''' The caller owns the returned command and must dispose it. A name of Nothing passes the check,
  ''' but ToLower then fails inside the Try, and that failure is logged and rethrown as
  ''' LogSavedException.
  ''' </summary>
  Public Function dbCmdSelectTabla(ByVal sTableName As String) As System.Data.IDbCommand

    Dim sCommand As StringBuilder

    Dim dbCmd As System.Data.IDbCommand = Nothing

    CompruebaNombreTabla(sTableName)

    Try
      sCommand = New StringBuilder

      sCommand.Append("SELECT * ")
      sCommand.Append("FROM " & sTableName & " ")

      ' The name is compared in lower case, so any capitalisation of datos_entidades_organismos
      ' gets the organism-type filter.
      If sTableName.ToLower() = "datos_entidades_organismos" Then
        sCommand.Append("WHERE (id_tipo_organismo = " & TIPO_ORGANISMO_COLEGIO & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_DELEGACION & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_BANCO & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_OFICINA_BANCARIA & ") ")
      End If

      ' If building the command fails, any partly made command is disposed and the error is logged
      ' before LogSavedException is thrown.
      dbCmd = Database.Item("DBCentral").NewCommand(sCommand.ToString)

    Catch exc As Exception

      If dbCmd IsNot Nothing Then dbCmd.Dispose()
      dbCmd = Nothing
      Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)

      Throw New Generic.Log.LogSavedException

    Finally
      sCommand = Nothing
    End Try

    Return dbCmd

  End Function

  ''' <summary>
  ''' The date is written into the SQL text as a literal by QueryLiteral.FromDateTime and is not
  ''' passed as a parameter. The comparison is strict, so rows stamped exactly at the client's date
  ''' are not returned again.
  ''' </summary>
  Public Function dbCmdSelectValoresTablaModificados(ByVal sTableName As String, ByVal dFechaUltimaAct As Date) As System.Data.IDbCommand

    Dim sCommand As StringBuilder
    Dim dbCmd As System.Data.IDbCommand = Nothing

    CompruebaNombreTabla(sTableName)

    Try
      sCommand = New StringBuilder

      sCommand.Append("SELECT * ")
      sCommand.Append("FROM " & sTableName & " ")
      sCommand.Append("WHERE Ultima_Modificacion_Fecha > " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaUltimaAct))

      If sTableName.ToLower() = "datos_entidades_organismos" Then
        ' The outer parentheses are needed because AND binds tighter than OR. Without them, "date
        ' AND type=5 OR type=6" would return every type 6 row whatever its date.
        sCommand.Append(" AND ( (id_tipo_organismo = " & TIPO_ORGANISMO_COLEGIO & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_DELEGACION & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_BANCO & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_SOCIEDADES_COLECTIVAS & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_ORGANISMOS_AUTONOMOS & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_OFICINA_BANCARIA & ") ) ")
      End If

      dbCmd = Database.Item("DBCentral").NewCommand(sCommand.ToString)


    Catch exc As Exception

      If dbCmd IsNot Nothing Then dbCmd.Dispose()
      dbCmd = Nothing
      Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)

      Throw New Generic.Log.LogSavedException

    Finally
      sCommand = Nothing

    End Try


    Return dbCmd

  End Function

  ''' <summary>
  ''' Builds the same incremental query as dbCmdSelectValoresTablaModificados, then adds
  ''' table-specific exclusions. Each exclusion is added only when the name matches, so other tables
  ''' get just the date and organism filters.
  ''' </summary>
  Public Function dbCmdSelectValoresTablaModificadosTorneRa(ByVal sTableName As String, ByVal dFechaUltimaAct As Date) As System.Data.IDbCommand

    Dim sCommand As StringBuilder
    Dim dbCmd As System.Data.IDbCommand = Nothing

    CompruebaNombreTabla(sTableName)

    Try
      sCommand = New StringBuilder

      sCommand.Append("SELECT * ")
      sCommand.Append("FROM " & sTableName & " ")
      sCommand.Append("WHERE Ultima_Modificacion_Fecha > " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaUltimaAct))

      If sTableName.ToLower() = "datos_entidades_organismos" Then
        sCommand.Append(" AND ( (id_tipo_organismo = " & TIPO_ORGANISMO_COLEGIO & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_DELEGACION & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_BANCO & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_SOCIEDADES_COLECTIVAS & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_ORGANISMOS_AUTONOMOS & ") OR ")
        sCommand.Append("(id_tipo_organismo = " & TIPO_ORGANISMO_OFICINA_BANCARIA & ") ) ")
      End If

      ' Or here evaluates both sides, which does no harm because both are plain string
      ' comparisons.
      If sTableName.ToLower() = TIPO_DOCUMENTOS_TITULOS_BAREMACION.ToLower() Or sTableName.ToLower() = (TIPO_DOCUMENTOS_TITULOS_BAREMACION & "_idiomas").ToLower Then
        sCommand.Append(" AND  (id_tipo_documento_titulo <> " & ID_TIPO_DOCUMENTO_TITULOS_OTROS_SS & ")")
      End If

      If sTableName.ToLower() = TIPO_ENTIDADES_CRITERIOS.ToLower() Then
        ' This drops only the rows whose entity is 1 and whose criterion is 56.
        sCommand.Append(" AND  (id_entidad <> " & ID_TIPO_ENTIDAD_BUSQUEDA_EXPEDIENTE & " OR id_Criterio_Busqueda<>" & ID_TIPO_CRITERIO_BUSQUEDA_EXPEDIENTE_CODIGO_ARCHIVO & ")")
      End If


      ' Unlike Tipos_Entidades_Criterios, this table loses criterion 56 for every entity, not only
      ' for entity 1.
      If sTableName.ToLower() = TIPO_CRITERIOS_ENTIDADES_BUSCABLES.ToLower() Then
        sCommand.Append(" AND  (id_Criterio_Busqueda<>" & ID_TIPO_CRITERIO_BUSQUEDA_EXPEDIENTE_CODIGO_ARCHIVO & ")")
      End If

      dbCmd = Database.Item("DBCentral").NewCommand(sCommand.ToString)


    Catch exc As Exception

      If dbCmd IsNot Nothing Then dbCmd.Dispose()
      dbCmd = Nothing
      Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)

      Throw New Generic.Log.LogSavedException

    Finally
      sCommand = Nothing

    End Try


    Return dbCmd

  End Function

  ''' <summary>
  ''' Has no date filter, so each call returns the whole filtered certificate set. The LEFT OUTER
  ''' JOIN with IS NOT NULL keeps certificates whose entity appears in VisadoresDisponibles.
  ''' DISTINCT collapses the duplicates produced when an entity has several VisadoresDisponibles
  ''' rows.
  ''' </summary>
  Public Function dbCmdSelectCertificados() As System.Data.IDbCommand

    Dim sCommand As StringBuilder
    Dim dbCmd As System.Data.IDbCommand = Nothing

    Try
      sCommand = New StringBuilder

      sCommand.Append(" Select DISTINCT ")
      sCommand.Append(" Certificados.Id_Certificado, Certificados.Id_Entidad, Certificados.NombreContenedor, Certificados.Numero_Serie, ")
      sCommand.Append(" Certificados.Id_Autoridad_Certificacion, Certificados.Fecha_Inicio_Validez, Certificados.Fecha_Fin_Validez, Certificados.Id_Tipo_Uso_Certificado, ")
      sCommand.Append(" Certificados.Ruta_Certificado, Certificados.Ultima_Modificacion_Fecha, Certificados.Ultima_Modificacion_Usuario ")
      sCommand.Append(" FROM         Certificados LEFT OUTER JOIN ")
      sCommand.Append(" VisadoresDisponibles ON Certificados.Id_Entidad = VisadoresDisponibles.id_entidad ")
      sCommand.Append(" WHERE     (VisadoresDisponibles.id_entidad IS NOT NULL) OR ")
      ' Certificates of the entities in this fixed list are included even when
      ' VisadoresDisponibles has no row for them.
      sCommand.Append("           (Certificados.Id_Entidad IN (11, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)) ")

      dbCmd = Database.Item("DBCentral").NewCommand(sCommand.ToString)


    Catch exc As Exception

      If dbCmd IsNot Nothing Then dbCmd.Dispose()
      dbCmd = Nothing
      Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)

      Throw New Generic.Log.LogSavedException

    Finally
      sCommand = Nothing

    End Try


    Return dbCmd

  End Function

End Class
