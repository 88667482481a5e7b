' Builds, without running, SQL commands against the database registered as "DBCentral" for several
' jobs: reading the economic data of official-works phases, copying a document's work-type and
' renovation rows into another document, listing technical-supervision surfaces, and reading
' technical data and the supervision use catalog. Each function assembles SQL text in a
' StringBuilder, writes numeric keys into it as literals, and hands the text to NewCommand; the
' caller executes the returned IDbCommand and disposes of it. If anything fails while the text is
' built, the exception is written to the server log and replaced by LogSavedException. The
' functions share no state, so they can be called in any order; the four copy functions add audit
' columns only when Audit.IsAuditColumnsPresent is true.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas

#Region "Obra Oficial DocMem"
    'Obtenemos datos de economicos de las fases que previamente han sido revisados porque la direccion tecnica ha empezado a gastar horas
    Public Function dbCmdSelectDatosComplementariosObraOficialEcoFases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidad As Integer) As IDbCommand
        ' Returns one row per phase for the given expediente, document and entity, with each
        ' amount passed through dbo.moneda; Total adds both contributions and both VAT amounts
        ' before formatting, so Aport_Sede 100, Aport_Deleg 50, Iva_Sede 21 and Iva_Deleg 10.5
        ' give a Total built from 181.5. Single columns pass 0 as the second argument of
        ' dbo.moneda and Total passes 1; what that argument changes is decided inside the database
        ' function.
        Dim sb As StringBuilder

        Dim dbCmd As IDbCommand
        Try
            ' 122 is only the starting capacity; the StringBuilder grows as the longer text below
            ' is appended.
            sb = New StringBuilder(122)

            sb.Append(" SELECT Id_Expediente, Id_Documento, Id_Entidad, " & _
                      " Id_Fase, " & _
                      " Fase," & _
                      " dbo.moneda(honorarios,0) as Honorarios," & _
                      " dbo.moneda(Aport_Sede,0) as Aport_Sede," & _
                      " dbo.moneda(Aport_Deleg,0) as Aport_Deleg," & _
                      " dbo.moneda(Iva_Sede,0) as Iva_Sede," & _
                      "dbo.moneda(Iva_Deleg,0) as Iva_Deleg," & _
                      " dbo.moneda(Aport_Sede+aport_deleg+iva_sede+iva_deleg,1) as Total," & _
                      "dbo.moneda(Coef_C,0) as Coef_C," & _
                      "dbo.moneda(Porcentaje_Aport,0) as  Porcentaje_Aport   ")

            sb.Append(" FROM Datos_Complementarios_Economicos_Fases_OO ")

            ' Each key is turned into SQL text by the DBCentral database's QueryLiteral.FromNumber
            ' instead of being concatenated directly; the three conditions together select the
            ' rows of one document of one entity.
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sb.Append(" AND Id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            ' NewCommand only creates the command from the text; nothing runs against the database
            ' here.
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch exa As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' The original exception is logged and not passed up, so callers catching
            ' LogSavedException only learn that the details are already in the log file.
            LogServer.SaveErrorInLogFile(exa)
            Throw New LogSavedException()
        Finally
            ' Clearing the builder does not affect the command being returned; it happens on
            ' success and on failure alike.
            sb = Nothing
        End Try
        Return dbCmd
    End Function

    'Obtenemos datos de economicos de las fases que previamente han sido revisados porque la direccion tecnica ha empezado a gastar horas
    Public Function dbCmdSelectDatosComplementariosObraOficialEcoFasesTotal(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidad As Integer) As IDbCommand
        ' Uses the same filter as the per-phase query but sums the four amounts over all matching
        ' phases into a single Total row, so two phases with sums 181.5 and 60 give a Total built
        ' from 241.5. With no matching phases, SQL SUM returns NULL, and how dbo.moneda treats
        ' NULL is up to that function.
        Dim sb As StringBuilder

        Dim dbCmd As IDbCommand
        Try
            sb = New StringBuilder(122)

            sb.Append(" SELECT dbo.moneda(sum(Aport_Sede+aport_deleg+iva_sede+iva_deleg),1) as Total    ")

            sb.Append(" FROM Datos_Complementarios_Economicos_Fases_OO ")

            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sb.Append(" AND Id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch exa As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exa)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function
#End Region

#Region "Datos Complementarios de Obra Oficial"
    ''' <summary>
    ''' Copies one document's work-type flags into another with a single INSERT ... SELECT, so the
    ''' database copies the rows itself without reading them into memory. The new expediente and
    ''' document ids are written into the SELECT list as constants, and every other value comes from
    ''' the source rows. If the source document has no rows, nothing is inserted and no error is
    ''' raised.
    ''' </summary>
    Friend Function dbCmdInsertDocumentosTipoObraDeDocumentoEnOtro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdExpedienteNuevo As Integer, ByVal iIdDocumentoNuevo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder
        Dim sAuditColumns As String = ""
        Dim sAuditValues As String = ""

        Try
            'Comprobar si es Auditable
            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sb = New StringBuilder(235)
            sb.Append(" INSERT INTO Documentos_tipo_obra  ")
            sb.Append(" (Id_expediente , Id_Documento,Edificacion,Obra_nueva,Reforma_Completa, Reforma_Parcial,Demolicion_Parcial, Cambio_Uso ")
            ' The column list is closed here, after the audit columns, so this parenthesis has to
            ' stay after them whether they are empty or not.
            sb.Append(" " & sAuditColumns & ")") '' INFORMACION DE AUDITORIA
            sb.Append(" SELECT ")
            ' The target ids come straight from Integer.ToString, which can only produce digits
            ' and an optional minus sign.
            sb.Append(iIdExpedienteNuevo.ToString)
            sb.Append(" , ")
            sb.Append(iIdDocumentoNuevo.ToString)
            sb.Append(" , Edificacion,Obra_nueva,Reforma_Completa, Reforma_Parcial,Demolicion_Parcial, Cambio_Uso ")
            sb.Append((" " & sAuditValues) & "") '' INFORMACION DE AUDITORIA
            sb.Append(" From Documentos_tipo_obra ")
            ' The source is selected only by expediente and document, so every row of that
            ' document is copied: with source (10, 3) and target (20, 1), each row under (10, 3)
            ' is inserted again under (20, 1) with the same flags.
            sb.Append(" Where Id_expediente= " & iIdExpediente.ToString & " And Id_documento=" & iIdDocumento.ToString)
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Applies the same INSERT ... SELECT pattern to singular elements: each source pair of
    ''' Id_Elemento_Singular and Valor becomes one new row under the new ids, and the audit values
    ''' are inserted on every copied row.
    ''' </summary>
    Friend Function dbCmdInsertDocumentosElementosSingularesDeDocumentoEnOtro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdExpedienteNuevo As Integer, ByVal iIdDocumentoNuevo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder
        Dim sAuditColumns As String = ""
        Dim sAuditValues As String = ""

        Try
            'Comprobar si es Auditable
            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sb = New StringBuilder(235)
            sb.Append(" INSERT INTO Documentos_elementos_singulares  ")
            sb.Append(" (Id_expediente , Id_Documento, Id_Elemento_Singular, Valor ")
            sb.Append(" " & sAuditColumns & ")") '' INFORMACION DE AUDITORIA
            sb.Append(" SELECT ")
            sb.Append(iIdExpedienteNuevo.ToString)
            sb.Append(" , ")
            sb.Append(iIdDocumentoNuevo.ToString)
            sb.Append(" , Id_Elemento_Singular, Valor ")
            sb.Append((" " & sAuditValues) & "") '' INFORMACION DE AUDITORIA
            sb.Append(" From Documentos_elementos_singulares  ")
            sb.Append(" Where Id_expediente= " & iIdExpediente.ToString & " And Id_documento=" & iIdDocumento.ToString)
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Applies the same copy to partial renovation rows, keeping each source row's
    ''' Id_Reforma_Parcial and Valor under the new expediente and document.
    ''' </summary>
    Friend Function dbCmdInsertDocumentosReformasParcialesDeDocumentoEnOtro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdExpedienteNuevo As Integer, ByVal iIdDocumentoNuevo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder
        Dim sAuditColumns As String = ""
        Dim sAuditValues As String = ""

        Try
            'Comprobar si es Auditable
            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sb = New StringBuilder(235)
            sb.Append(" INSERT INTO Documentos_Reformas_Parciales  ")
            sb.Append(" (Id_expediente , Id_Documento, Id_Reforma_Parcial, Valor ")
            sb.Append(" " & sAuditColumns & ")") '' INFORMACION DE AUDITORIA
            sb.Append(" SELECT ")
            sb.Append(iIdExpedienteNuevo.ToString)
            sb.Append(" , ")
            sb.Append(iIdDocumentoNuevo.ToString)
            sb.Append(" , Id_Reforma_Parcial, Valor ")
            sb.Append((" " & sAuditValues) & "") '' INFORMACION DE AUDITORIA
            sb.Append(" From Documentos_Reformas_Parciales  ")
            sb.Append(" Where Id_expediente= " & iIdExpediente.ToString & " And Id_documento=" & iIdDocumento.ToString)
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Copies the per-installation rows of the partial renovations, keeping both Id_Reforma_Parcial
    ''' and Id_Reforma_Parcial_Instalacion. If the renovation copy above is made for the same pair
    ''' of documents, the copied installation rows carry the same Id_Reforma_Parcial values as the
    ''' copied renovation rows.
    ''' </summary>
    Friend Function dbCmdInsertDocumentosReformasParcialesInstalacionesDeDocumentoEnOtro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdExpedienteNuevo As Integer, ByVal iIdDocumentoNuevo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder
        Dim sAuditColumns As String = ""
        Dim sAuditValues As String = ""

        Try
            'Comprobar si es Auditable
            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sb = New StringBuilder(235)
            sb.Append(" INSERT INTO Documentos_Reformas_Parciales_Instalaciones  ")
            sb.Append(" (Id_expediente , Id_Documento, Id_Reforma_Parcial,  Id_Reforma_Parcial_Instalacion,Valor ")
            sb.Append(" " & sAuditColumns & ")") '' INFORMACION DE AUDITORIA
            sb.Append(" SELECT ")
            sb.Append(iIdExpedienteNuevo.ToString)
            sb.Append(" , ")
            sb.Append(iIdDocumentoNuevo.ToString)
            sb.Append(" , Id_Reforma_Parcial, Id_Reforma_Parcial_Instalacion, Valor ")
            sb.Append((" " & sAuditValues) & "") '' INFORMACION DE AUDITORIA
            sb.Append(" From Documentos_Reformas_Parciales_Instalaciones ")
            sb.Append(" Where Id_expediente= " & iIdExpediente.ToString & " And Id_documento=" & iIdDocumento.ToString)
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function
#End Region

#Region "Supervision Tecnica"
    ''' <summary>
    ''' Lists the surfaces of one document with their use names in one language, ordered by
    ''' Id_Fila_Transformacion. Rows with a Fecha_Eliminacion are left out, so deleted surfaces stay
    ''' in the table but are hidden. Because every join is inner, a surface whose use, expediente or
    ''' translation into iIdIdioma is missing is dropped entirely instead of appearing with an empty
    ''' name.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sb = New StringBuilder
            sb.Append("SELECT Documentos_Superficies_Supervision_Tecnica.Id_Superficie, ")
            sb.Append("Documentos_Superficies_Supervision_Tecnica.Id_Expediente, Documentos_Superficies_Supervision_Tecnica.Id_Documento, ")
            sb.Append("Documentos_Superficies_Supervision_Tecnica.Id_Fila_Transformacion, Documentos_Superficies_Supervision_Tecnica.Fecha_Eliminacion, ")
            sb.Append("Documentos_Superficies_Supervision_Tecnica.Nivel, Documentos_Superficies_Supervision_Tecnica.Id_Uso, ")
            sb.Append("Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre AS Uso, Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre_Corto AS Uso_Corto, ")
            sb.Append("Documentos_Superficies_Supervision_Tecnica.Numero_Plantas,Documentos_Superficies_Supervision_Tecnica.Id_Tipo_Planta, ")
            ' Superficie is converted to Decimal(15,2), which SQL Server rounds, so a stored
            ' 120.456 comes back as 120.46.
            sb.Append("Documentos_Superficies_Supervision_Tecnica.Es_reforma, Documentos_Superficies_Supervision_Tecnica.Es_Sup_No_Requiere_Rev_Normativa,Convert(Decimal(15,2),Documentos_Superficies_Supervision_Tecnica.Superficie) as Superficie ")
            ' The Expedientes join adds no columns; it only keeps surfaces whose expediente row
            ' exists.
            sb.Append(" FROM (( Documentos_Superficies_Supervision_Tecnica INNER JOIN ")
            sb.Append(" Tipos_Usos_Supervision_Tecnica ON Documentos_Superficies_Supervision_Tecnica.Id_Uso = Tipos_Usos_Supervision_Tecnica.Id_Uso) INNER JOIN ")
            sb.Append(" Expedientes ON Documentos_Superficies_Supervision_Tecnica.Id_Expediente = Expedientes.Id_Expediente) INNER JOIN ")
            sb.Append(" Tipos_Usos_Supervision_Tecnica_Idiomas ON Tipos_Usos_Supervision_Tecnica.Id_Uso = Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Uso ")
            sb.Append(" WHERE Documentos_Superficies_Supervision_Tecnica.Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Documentos_Superficies_Supervision_Tecnica.Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sb.Append(" AND Documentos_Superficies_Supervision_Tecnica.Fecha_Eliminacion IS NULL")
            sb.Append(" AND Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sb.Append(" ORDER BY Documentos_Superficies_Supervision_Tecnica.Id_Fila_Transformacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Has the same shape as dbCmdSelectDocumentoSuperficies but reads
    ''' Trabajos_Superficies_Supervision_Tecnica and the work-use catalog, and returns the work-kind
    ''' columns instead of Es_reforma. Uso_Corto here is the translation table's ID column, not a
    ''' short name, and Superficie is returned without rounding.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoSuperficiesNuevoCalculo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sb = New StringBuilder
            sb.Append("SELECT Trabajos_Superficies_Supervision_Tecnica.Id_Superficie, ")
            sb.Append("Trabajos_Superficies_Supervision_Tecnica.Id_Expediente, Trabajos_Superficies_Supervision_Tecnica.Id_Documento, ")
            sb.Append("Trabajos_Superficies_Supervision_Tecnica.Id_Fila_Transformacion, Trabajos_Superficies_Supervision_Tecnica.Fecha_Eliminacion, ")
            sb.Append("Trabajos_Superficies_Supervision_Tecnica.Nivel, Trabajos_Superficies_Supervision_Tecnica.Id_Uso, ")
            sb.Append("Tipos_Trabajos_Usos_Idiomas.Nombre AS Uso, Tipos_Trabajos_usos_Idiomas.ID AS Uso_Corto, ")
            sb.Append("Trabajos_Superficies_Supervision_Tecnica.Numero_Plantas,Trabajos_Superficies_Supervision_Tecnica.Id_Tipo_Planta, ")
            ' These columns have no table prefix, so the statement works only while none of the
            ' joined tables except the surfaces table has a column with the same name.
            sb.Append("Edificacion, Mayor_Estructura, Mayor_Envolvente,Mayor_Reforma_Interior,Instalaciones,Acabados, ")
            sb.Append("Trabajos_Superficies_Supervision_Tecnica.Superficie ")
            sb.Append(" FROM (( Trabajos_Superficies_Supervision_Tecnica INNER JOIN ")
            ' The surface's Id_Uso is matched against Id_Tipo_trabajo_Uso of the work-use catalog,
            ' not against an Id_Uso column.
            sb.Append(" Tipos_TRabajos_Usos On Trabajos_Superficies_Supervision_Tecnica.Id_Uso = Tipos_Trabajos_Usos.Id_Tipo_trabajo_Uso) INNER JOIN ")
            sb.Append(" Expedientes On Trabajos_Superficies_Supervision_Tecnica.Id_Expediente = Expedientes.Id_Expediente) INNER JOIN ")
            sb.Append(" Tipos_Trabajos_Usos_Idiomas On Tipos_Trabajos_Usos.Id_Tipo_trabajo_Uso = Tipos_Trabajos_Usos_Idiomas.Id_Tipo_trabajo_Uso ")
            sb.Append(" WHERE Trabajos_Superficies_Supervision_Tecnica.Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" And Trabajos_Superficies_Supervision_Tecnica.Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sb.Append(" And Trabajos_Superficies_Supervision_Tecnica.Fecha_Eliminacion Is NULL")
            sb.Append(" And Tipos_Trabajos_Usos_Idiomas.Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sb.Append(" ORDER BY Trabajos_Superficies_Supervision_Tecnica.Id_Fila_Transformacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns the work surfaces of one document together with the translated plant-type name as
    ''' Tipo_Planta. Plant types are joined with a LEFT OUTER JOIN, so a surface with no plant type,
    ''' or with no translation for it, still appears with Tipo_Planta NULL. DISTINCT removes
    ''' repeated rows, and Superficie is rounded to two decimals with NULL returned as 0, so a
    ''' missing 118.005 area becomes 0 and a stored 118.005 becomes 118.01.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoSuperficiesNuevoCalculoWebCe(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sb = New StringBuilder
            sb.Append(" Select  Distinct Trabajos_Superficies_Supervision_Tecnica.Id_Superficie,   ")
            sb.Append("    Trabajos_Superficies_Supervision_Tecnica.Id_Fila_Transformacion, Trabajos_Superficies_Supervision_Tecnica.Nivel, ")
            sb.Append(" Trabajos_Superficies_Supervision_Tecnica.Id_Uso, Trabajos_Superficies_Supervision_Tecnica.Numero_Plantas, ")
            sb.Append(" Trabajos_Superficies_Supervision_Tecnica.Id_Tipo_Planta, TIPOS_Baremacion_Plantas_Idiomas.Nombre as Tipo_Planta ,Trabajos_Superficies_Supervision_Tecnica.Edificacion, Trabajos_Superficies_Supervision_Tecnica.Mayor_Estructura, ")
            sb.Append(" Trabajos_Superficies_Supervision_Tecnica.Mayor_Envolvente, Trabajos_Superficies_Supervision_Tecnica.Mayor_Reforma_Interior, Trabajos_Superficies_Supervision_Tecnica.Instalaciones, ")
            sb.Append(" Trabajos_Superficies_Supervision_Tecnica.Acabados, Isnull(Convert(decimal(10,2),Trabajos_Superficies_Supervision_Tecnica.Superficie),0) as Superficie ")
            sb.Append(" From Trabajos_Superficies_Supervision_Tecnica INNER Join ")
            sb.Append(" Tipos_Trabajos_Usos On Trabajos_Superficies_Supervision_Tecnica.Id_Uso = Tipos_Trabajos_Usos.Id_Tipo_Trabajo_Uso INNER Join ")
            sb.Append(" Expedientes On Trabajos_Superficies_Supervision_Tecnica.Id_Expediente = Expedientes.Id_Expediente INNER Join ")
            sb.Append(" Tipos_Trabajos_Usos_Idiomas On Tipos_Trabajos_Usos.Id_Tipo_Trabajo_Uso = Tipos_Trabajos_Usos_Idiomas.Id_Tipo_Trabajo_Uso LEFT OUTER Join ")
            ' The Id_Idioma test is placed in the ON clause to keep the join outer; in WHERE it
            ' would discard every surface that has no matching plant-type row.
            sb.Append(" TIPOS_Baremacion_Plantas_Idiomas On Trabajos_Superficies_Supervision_Tecnica.Id_Tipo_Planta = TIPOS_Baremacion_Plantas_Idiomas.Id_Tipo_Planta And TIPOS_Baremacion_Plantas_Idiomas.Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            sb.Append(" WHERE Trabajos_Superficies_Supervision_Tecnica.Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" And Trabajos_Superficies_Supervision_Tecnica.Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sb.Append(" And Trabajos_Superficies_Supervision_Tecnica.Fecha_Eliminacion Is NULL")
            ' The use translation is still filtered in WHERE, so, unlike the plant type, a surface
            ' whose use has no translation in iIdIdioma is not returned.
            sb.Append(" And Tipos_Trabajos_Usos_Idiomas.Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sb.Append(" ORDER BY Trabajos_Superficies_Supervision_Tecnica.Id_Fila_Transformacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Lists the surfaces of several expedientes at once, including every column and excluding
    ''' deleted rows. The text of sIdsExpedientes is pasted after "In", so the caller supplies the
    ''' whole parenthesised list: "(12, 15)" gives "Id_Expediente In (12, 15)".
    ''' </summary>
    Friend Function dbCmdSelectExpedientesSuperficies(ByVal sIdsExpedientes As String, ByVal iIdDocumentoPedido As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            ' Before the list is pasted into the SQL, it must contain only digits, whitespace,
            ' commas and parentheses; "(12, 15)" passes, and "(12,a)" raises ArgumentException,
            ' which the Catch below logs and turns into LogSavedException.
            If sIdsExpedientes IsNot Nothing AndAlso Not Regex.IsMatch(sIdsExpedientes, "^[\d\s,()]*$") Then
                Throw New ArgumentException("Lista de expedientes no válida.", "sIdsExpedientes")
            End If
            sb = New StringBuilder
            sb.Append("Select * ")
            sb.Append(" FROM Documentos_Superficies_Supervision_Tecnica ")
            sb.Append(" WHERE Documentos_Superficies_Supervision_Tecnica.Id_Expediente In " & sIdsExpedientes.ToString)
            sb.Append(" And Documentos_Superficies_Supervision_Tecnica.Fecha_Eliminacion Is NULL")
            ' A document id of 0 or less means no document filter, so every document of the listed
            ' expedientes is returned; with 7, only document 7 is.
            If iIdDocumentoPedido > 0 Then
                sb.Append(" And Documentos_Superficies_Supervision_Tecnica.id_documento = " & iIdDocumentoPedido.ToString)
            End If
            sb.Append(" ORDER BY Documentos_Superficies_Supervision_Tecnica.Id_Fila_Transformacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function

#End Region

#Region " Informe Supervisión Técnica "
    ''' <summary>
    ''' Lists the earlier documents of an expediente that have at least one surface row. The comma
    ''' joins link each document to its expediente and surfaces, and "&lt;" keeps only ids below the
    ''' given one, so for document 5, documents 2 and 4 with surfaces are returned while 3 without
    ''' surfaces and 5 itself are not. DISTINCT collapses the one-row-per-surface join into one row
    ''' per document, and surfaces with Fecha_Eliminacion set still count here.
    ''' </summary>
    Public Function dbCmdSelectDocumentosSuperficiesSupTecAnteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sb = New StringBuilder(448)
            sb.Append("Select distinct d.id_expediente As Id_Expediente, Expediente_Codigo, d.id_documento As Id_Documento, d.Titulo As Titulo ")
            sb.Append(" FROM documentos d , documentos_Superficies_Supervision_tecnica s, expedientes e")
            sb.Append(" WHERE e.id_expediente=d.id_expediente And d.id_expediente = s.id_expediente And d.id_documento = s.id_documento ")
            sb.Append(" And d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" And d.id_documento < " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns PEM, the dwelling counts and the surface of one document from
    ''' Documentos_DatosTecnicos; if no row exists for that key, the result is empty.
    ''' </summary>
    Friend Function dbCmdSelectDatosTecnicos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sb = New StringBuilder
            sb.Append("Select PEM, Numero_Viviendas, Numero_Viviendas_Afectadas, Superficie ")
            sb.Append("FROM Documentos_DatosTecnicos ")
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns the whole technical-supervision use catalog in one language, sorted by Orden, with
    ''' the minimum effort, the Ms limits, the scale factor and the validity dates. Rows are not
    ''' filtered by Fecha_Inicial or Fecha_Final, so out-of-date uses are included and the caller
    ''' chooses by date. A use without a translation in iIdIdioma is left out by the inner join.
    ''' </summary>
    Friend Function dbCmdSelectTiposUsosSupervisionTecnica(ByVal iIdIdioma As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sb = New StringBuilder
            sb.Append("Select Tipos_Usos_Supervision_Tecnica.Id_Uso, Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre, ")
            sb.Append("Tipos_Usos_Supervision_Tecnica_Idiomas.Nombre_Corto, Tipos_Usos_Supervision_Tecnica.Esfuerzo_Minimo, ")
            sb.Append("Tipos_Usos_Supervision_Tecnica.MsMinimo, Tipos_Usos_Supervision_Tecnica.MsMaximo, Tipos_Usos_Supervision_Tecnica.Factor_Escala, ")
            sb.Append("Tipos_Usos_Supervision_Tecnica.orden, Tipos_Usos_Supervision_Tecnica.Fecha_Inicial, Tipos_Usos_Supervision_Tecnica.Fecha_Final ")
            sb.Append("FROM Tipos_Usos_Supervision_Tecnica ")
            sb.Append("INNER JOIN Tipos_Usos_Supervision_Tecnica_Idiomas On Tipos_Usos_Supervision_Tecnica.Id_Uso = Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Uso ")
            sb.Append("WHERE Tipos_Usos_Supervision_Tecnica_Idiomas.Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sb.Append(" Order by Orden ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return dbCmd
    End Function

#End Region


End Module
