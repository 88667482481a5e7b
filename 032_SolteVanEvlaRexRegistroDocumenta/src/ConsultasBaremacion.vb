' Builds SQL SELECT text for baremación lookups and returns it as strings, without running any
' query. The lookups are the budget interval an amount falls in, a coefficient for an interval,
' phase, installation and period, the yearly update coefficient, the update coefficient for a year
' and three-month group, and the module of a municipality in a year. Integers and years are
' concatenated straight into the WHERE clauses. Every function logs an unexpected exception to the
' remote log and throws a new LogSavedException in its place.
Imports Generic
Imports Generic.Databases

Friend Module ConsultasBaremacion


    Private Const TABLA_INTERVALOS_PRESUPUESTOS As String = "TIPOS_Baremacion_Intervalos_Presupuestos"
    Private Const TABLA_INTERVALOS_C As String = "TIPOS_Baremacion_Intervalos_Coeficientes"
    Private Const TABLA_INTERVALOS_COEFICIENTES_CA_VIGENTES As String = "TIPOS_Baremacion_Coeficientes_CA_Anuales"
    Private Const TABLA_MODULOS_MUNICIPIOS As String = "Tipos_baremacion_municipios_modulos"
    Private Const TABLA_MODULOS As String = "Tipos_Baremacion_Modulos"
    ''' <summary>
    ''' Rows in this table are keyed by year and by a group number from 1 to 4, as derived in
    ''' sSqlSelectCoeficienteActualizacionDireccion.
    ''' </summary>
    Private Const TABLA_COEFICIENTES_ACTUALIZACION_DIRECCION As String = "TIPOS_Baremacion_Coeficientes_Ca"


    Friend Function sSqlSelectIntervaloAfectado(ByVal PMB As Double) As String
        ' El select del importe del IQL correspondiente.
        Dim sqlBuilder As Text.StringBuilder

        Try

            sqlBuilder = New Text.StringBuilder(588)

            ' Takes the two highest interval ids whose lower bound is at or below the amount. With
            ' Desde 0, 1000 and 5000 on ids 1, 2 and 3, an amount of 3000 returns ids 2 and 1.
            ' Hasta and Limite come back so the rows can be checked against the amount.
            sqlBuilder.Append("SELECT TOP 2 Id_Intervalo, Desde, Hasta, Limite FROM ")

            sqlBuilder.Append(TABLA_INTERVALOS_PRESUPUESTOS.ToString)

            ' The Double is formatted by the DBCache database's literal helper rather than by VB
            ' string concatenation, which would use the current culture's decimal separator.
            sqlBuilder.Append(" WHERE " & " Desde<= " & Database.Item("DBCache").QueryLiteral.FromNumber(PMB))

            sqlBuilder.Append(" ORDER BY Id_Intervalo DESC")

            Return sqlBuilder.ToString

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Clearing the builder has no effect on the result, because the string was already
            ' produced before Finally runs.
            sqlBuilder = Nothing
        End Try

    End Function


    Friend Function sSqlSelectCoeficientesCFases(ByVal idintervalo As Integer, ByVal idfase As Integer, ByVal iIdInstalacion As Integer, ByVal IdInstalacionIndiferente As Integer, ByVal iPeriodo As Integer) As String
        ' El select del coeficiente de fases correspondiente.
        Dim sqlBuilder As Text.StringBuilder

        Try

            sqlBuilder = New Text.StringBuilder(588)

            sqlBuilder.Append("SELECT Valor_Coeficiente FROM ")

            sqlBuilder.Append(TABLA_INTERVALOS_C.ToString)
            sqlBuilder.Append(" WHERE (ID_INTERVALO=" & idintervalo)
            sqlBuilder.Append(" AND ID_FASE=" & idfase & ")")

            ' The parentheses keep the OR local, so a row for the specific installation and a row
            ' for the indifferent one can both match. Up to two rows may therefore come back.
            sqlBuilder.Append(" AND (ID_INSTALACION=" & iIdInstalacion & " OR ID_INSTALACION=" & IdInstalacionIndiferente & ")")
            sqlBuilder.Append(" AND (Id_periodo=" & iPeriodo.ToString & ")")
            Return sqlBuilder.ToString

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try

    End Function

    Friend Function sSqlSelectCoeficienteActualizacionVigente(ByVal dtFechaEntrada As Object) As String
        Dim iAno As Integer
        Dim sqlBuilder As Text.StringBuilder
        ' Devuelve la select del coeficiente de actualización correspondiente a la fecha de entrada.
        Try
            ' Year converts the Object to a Date at run time; a value that cannot be converted
            ' throws, which is logged and replaced below. Only the year reaches the query.
            iAno = Year(dtFechaEntrada)
            sqlBuilder = New Text.StringBuilder(588)
            sqlBuilder.Append("SELECT CA FROM ")
            sqlBuilder.Append(TABLA_INTERVALOS_COEFICIENTES_CA_VIGENTES.ToString)
            sqlBuilder.Append(" WHERE ID_ANO=" & iAno)
            Return sqlBuilder.ToString
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try
    End Function

    Public Function sSqlSelectCoeficienteActualizacionDireccion(ByVal dtfechaentrada As Date) As String
        Dim iAno As Integer
        Dim iMes As Integer
        Dim iCuatrimestre As Integer
        Dim sqlBuilder As Text.StringBuilder
        ' Devuelve la select del coeficiente de actualización correspondiente a la fecha de entrada.
        Try
            iAno = dtfechaentrada.Year
            iMes = dtfechaentrada.Month
            ' Months 1–3, 4–6, 7–9 and 10–12 map to groups 1 to 4, so August (8) gives 3. Every
            ' month from 1 to 12 hits exactly one branch.
            If iMes <= 3 Then
                iCuatrimestre = 1
            ElseIf iMes > 3 And iMes <= 6 Then
                iCuatrimestre = 2
            ElseIf iMes > 6 And iMes <= 9 Then
                iCuatrimestre = 3
            ElseIf iMes > 9 Then
                iCuatrimestre = 4
            End If
            sqlBuilder = New Text.StringBuilder(247)
            sqlBuilder.Append("SELECT ca ")
            sqlBuilder.Append("FROM ")
            sqlBuilder.Append(TABLA_COEFICIENTES_ACTUALIZACION_DIRECCION.ToString)

            sqlBuilder.Append(" WHERE ( ")
            sqlBuilder.Append("id_ano = ")
            sqlBuilder.Append(iAno)
            sqlBuilder.Append(" ) AND ( ")
            sqlBuilder.Append("id_cuatrimestre = ")
            sqlBuilder.Append(iCuatrimestre)
            sqlBuilder.Append(" ")
            sqlBuilder.Append(") ")
            Return sqlBuilder.ToString
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try
    End Function

    Public Function sSqlSelectModuloAplicacion(ByVal dtFechaEntrada As String, ByVal idmunicipio As Integer) As String
        Dim iAno As Integer
        Dim sqlBuilder As Text.StringBuilder
        Try
            ' The string is parsed as a date by Year using the current culture, so the same text
            ' can yield a different year or a failure on another locale.
            iAno = Year(dtFechaEntrada)
            sqlBuilder = New Text.StringBuilder(248)

            sqlBuilder.Append("SELECT t.Id_Modulo,t.Modulo ")
            sqlBuilder.Append("FROM ")
            sqlBuilder.Append("Tipos_baremacion_municipios_modulos m,Tipos_Baremacion_Modulos t ")

            ' Joins each municipality row to its module by id_modulo, so the result gives the
            ' module's id and name.
            sqlBuilder.Append(" WHERE m.id_modulo=t.id_modulo and ( ")
            sqlBuilder.Append("id_ano = ")
            sqlBuilder.Append(iAno)
            sqlBuilder.Append(" ) AND ( ")
            sqlBuilder.Append("id_municipio = ")
            sqlBuilder.Append(idmunicipio)
            sqlBuilder.Append(" ) ")
            sqlBuilder.Append("")
            Return sqlBuilder.ToString
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try
    End Function


End Module
