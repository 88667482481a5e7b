' Builds the IDbCommand objects used to read and write economic concept and billing data, but does
' not run them. Each function assembles SQL text in a StringBuilder. It turns every argument into
' an inline literal through the QueryLiteral of the same Database.Item entry it then asks for the
' command with NewCommand, and the caller executes and disposes it. Reads of case and document
' data use "DBCentral", while inserts, updates, deletes and selects on the File Concept and Datos
' Facturacion tables use "DBCentralNavision". Errors while building are written with
' LogServer.SaveErrorInLogFile and rethrown as LogSavedException, except in
' dbCmdSelectDatosFacturacionEntidad, which binds a parameter and has no handler.
Imports System.Data.SqlClient
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan
Imports SolteVan.ComponentesDeServicio
Imports SolteVan.ComponentesDeServidor
Imports System.Text
Imports System.Data.Common
Imports System.Reflection

Partial Public Module Consultas

#Region "Tipos Concepto económico"

    ''' <summary>
    ''' Returns a command that reads the Custodia column of the title document type linked to one
    ''' document of one case. The comma join with the equality in WHERE acts as an inner join, so an
    ''' unknown document, or one with no matching tipos_documentos_titulos row, yields an empty
    ''' result rather than a NULL Custodia.
    ''' </summary>
    Public Function dbCmdSelectDocumentoTipoServicio(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSql As StringBuilder

        Try
            ' 303 is only the starting capacity; the builder grows when the text is longer, so
            ' editing the query needs no change here.
            sbSql = New StringBuilder(303)

            sbSql.Append(" Select tdt.Custodia as Custodia ")

            sbSql.Append("FROM tipos_documentos_titulos AS tdt , documentos AS doc ")
            sbSql.Append("WHERE doc.id_tipo_documento_titulo = tdt.id_tipo_documento_titulo  ")
            sbSql.Append(" AND Doc.Id_Expediente = ")
            ' Both ids become literals from the DBCentral QueryLiteral, the same entry that
            ' creates the command below, so the literal format matches the database that will run
            ' it.
            sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND Doc.Id_Documento = ")
            sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            sbSql.Append(" ")

            ' Returning from inside Try still runs the Finally block before the command reaches
            ' the caller.
            Return Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmdSelectDocumentoTipoServicio Is Nothing Then
                dbCmdSelectDocumentoTipoServicio.Dispose()
                dbCmdSelectDocumentoTipoServicio = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            ' Runs both after a normal return and after the rethrow in Catch; it only drops the
            ' local reference to the builder.
            sbSql = Nothing

        End Try

    End Function

#End Region

#Region "TORTAFEN Concepto Económico"

    ''' <summary>
    ''' Returns an INSERT command for one File Concept row. The column list and the VALUES list are
    ''' appended in matching order, so adding or moving a column means editing both at the same
    ''' position. The arguments mostly follow that order, except iIdConcepto, which fills two
    ''' columns, and four columns that get fixed values. A duplicate key or other database error
    ''' shows up only when the caller executes the command.
    ''' </summary>
    Public Function dbCmdInsertConceptoEconomicoNav(ByVal iIdConcepto As Integer _
                                  , ByVal iIdTipoConcepto As Integer _
                                  , ByVal iIdEntidadEmisora As Integer _
                                  , ByVal iIdEntidadDestino As Integer _
                                  , ByVal sDescripcion As String _
                                  , ByVal dImporte As Double _
                                  , ByVal dImporteIRPF As Double _
                                  , ByVal dIva As Double _
                                  , ByVal sConceptoEstatus As String _
                                  , ByVal dtFecha As Date _
                                  , ByVal iIdDelegacion As Integer _
                                  , ByVal iIdDelegacionEco As Integer _
                                  , ByVal sUsuario As String _
                                  , ByVal iIdExpediente As Integer _
                                  , ByVal dImporteInicial As Double _
                                  , ByVal iCantidad As Integer _
                                  , ByVal sIdComun As String _
                                  , ByVal sFormaPago As String _
                                  , ByVal iFacturaRegistrada As Integer _
                                  , ByVal iIdDelegacionProyecto As Integer _
                                  , ByVal iEstado As Integer _
                                  , ByVal iGestionCobro As Integer _
                                  , ByVal sDescripcion2 As String _
                                  , ByVal sMinutaNum As String _
                                  , ByVal dImporteRegistrar As Double _
                                  , ByVal iCobroEncargante As Integer _
                                  , ByVal idIdentificadorConcepto As Integer _
                                  , ByVal iReqEcoSatisfechos As Integer _
                                  , ByVal sCifNifEncargante As String _
                                  , ByVal sNombreEncargante As String _
                                  , ByVal sResena As String _
                                  , ByVal sExpedienteCodigo As String _
                                  , ByVal iIdDocumento As Integer _
                                  , ByVal dImporteNoFacturado As Double _
                                  , ByVal iIdInfo As Integer _
                                  , ByVal iIdColegiado As Integer _
                                  , ByVal dImporteCobrado As Double _
                                  , ByVal iLiquidable As Integer _
                                  , ByVal iImporteLiquidable As Integer _
                                  , ByVal iFacturable As Integer _
                                  , ByVal iLiquidar As Integer _
                                  , ByVal sUsuarioCX As String _
                                  , ByVal iRetirado As Integer _
                                  , ByVal iRetiradoAceptado As Integer _
                                  , ByVal iCobrado As Integer _
                                  , ByVal iFacturado As Integer _
                                  , ByVal iIdIrpf As Integer _
                                  , ByVal iAutomatico As Byte _
                                  , ByVal iEditable As Byte _
                                  , ByVal dPorcentaje As Double _
                                  , ByVal sNombreColegiado As String _
                                  , ByVal iTipoEntidad As Integer _
                                  , ByVal sExpedienteCodigoBELLAREX As String _
                                  , ByVal iTipoServicio As SolteVan.ComponentesDeServidor.Constantes.TiposServicios) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbSql = New StringBuilder(991)
            ' This column list fixes the order that every VALUES append below must follow one for
            ' one.
            sbSql.Append("INSERT INTO dynamicsnav..[TORTAFEN$TORTAFEN File Concept] ( Numero, [Id Concepto Económico], [Id Tipo Concepto] ")
            sbSql.Append(", [Id Entidad Emisora] , [Id Entidad Destino] , Descripción , Importe, [Importe IRPF]")
            sbSql.Append(", [Importe IVA] ,[Estatus Concepto] , [Fecha Concepto] , [Delegación tramitación], [Delegación ingreso] , [Última modificación fecha] , ")
            sbSql.Append(" [Última modificación usuario]  ,  [Id Expediente] , [Importe inicial],   ")
            sbSql.Append(" [Cantidad], [ID Común], [Forma de pago], [Factura registrada], [Delegación proyecto],  [Estado] , [Gestión cobro], [Descripción 2], [Minuta Num_], [Importe a Registrar], [Cobro a Encargante], ")
            sbSql.Append(" [Identificador Concepto], [Req_ Eq_ Satisfechos],[CIF_NIF Encargante], [Nombre Encargante] ,[Reseña],[Expediente Código],[Id Documento],[Importe No Facturado], [Id Informativo],[ID Colegiado], ")
            sbSql.Append("  [Nº Cliente], [Fecha registro], [Delegación cobro], [Usuario NA],[Importe Cobrado],[Liquidable], [Importe Liquidable], Facturable, Liquidar, [Usuario CX], ")
            sbSql.Append("  [Retirado],[Retirada aceptada],[Cobrado],[Facturado], [Id Irpf], Automatico, Editable, [Porcentaje cuota], [Nombre Colegiado],[Tipo Entidad], [Expediente Código BELLAREX], [Tipo servicio]) ")
            ' iIdConcepto is written twice, into Numero and into [Id Concepto Económico], so both
            ' columns of a new row carry the same id.
            sbSql.Append(" VALUES ( " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdConcepto))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdConcepto))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdTipoConcepto))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadEmisora))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadDestino))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sDescripcion))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dImporte))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dImporteIRPF))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dIva))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sConceptoEstatus))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromDate(dtFecha))
            ' The delegation ids are stored as text with a "0" put in front of the number, not
            ' padded to a width: 5 becomes "05", 12 becomes "012" and -1 becomes "0-1".
            ' iIdDelegacionEco and iIdDelegacionProyecto are handled the same way.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString("0" & iIdDelegacion.ToString))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString("0" & iIdDelegacionEco))
            ' The last-modification date is the server clock when the command is built, not
            ' dtFecha, so a command executed later still carries its build time.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromDate(Now))
            ' ToUpper is applied to sUsuario, sMinutaNum, sCifNifEncargante, sExpedienteCodigo and
            ' sUsuarioCX. If any of them is Nothing, the call throws, and the Catch logs it and
            ' raises LogSavedException. The other string arguments go to FromString unchanged.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sUsuario.ToUpper))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dImporteInicial))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iCantidad))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sIdComun))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sFormaPago))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iFacturaRegistrada))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString("0" & iIdDelegacionProyecto))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iEstado))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iGestionCobro))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sDescripcion2))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sMinutaNum.ToUpper))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dImporteRegistrar))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iCobroEncargante))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(idIdentificadorConcepto))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iReqEcoSatisfechos))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sCifNifEncargante.ToUpper))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sNombreEncargante))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sResena))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sExpedienteCodigo.ToUpper))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dImporteNoFacturado))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdInfo))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdColegiado))           'ID colegiado

            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(""))                       'Nº CLiente, para ver si el colegiado NO está dado de baja

            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromDate("01/01/1753"))               'Fecha registro
            ' These two empty strings fill [Delegación cobro] and [Usuario NA], the columns after
            ' [Fecha registro] in the list above; like [Nº Cliente] and [Fecha registro], they
            ' take no argument.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(""))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(""))

            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dImporteCobrado))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iLiquidable))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iImporteLiquidable))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iFacturable))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iLiquidar))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sUsuarioCX.ToUpper))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iRetirado))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iRetiradoAceptado))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iCobrado))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iFacturado))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdIrpf))
            ' The Byte flags iAutomatico and iEditable are formatted with FromNumber like the
            ' Integer flags around them.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iAutomatico))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iEditable))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dPorcentaje))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sNombreColegiado))
            ' iTipoEntidad is an Integer but goes through FromString, the builder used for the
            ' text columns, instead of FromNumber like the other ids.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(iTipoEntidad))  'tipo de entidad 1(colegiado),2(persona jurídica),3(persona física)
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sExpedienteCodigoBELLAREX))
            ' iTipoServicio is a Constantes.TiposServicios value written through FromNumber, and
            ' the closing parenthesis of VALUES is appended with it, so this must stay the last
            ' value.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iTipoServicio) & ")")

            ' The command is created on DBCentralNavision, the same entry whose QueryLiteral
            ' formatted every value above.
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            sbSql = Nothing

        End Try

        ' Reached only when building succeeded, because the Catch ends in Throw; dbCmd then holds
        ' the new command.
        Return dbCmd

    End Function


    ''' <summary>The NIF and name (a person's, else an organism's) of an entity, for its billing data.</summary>
    Public Function dbCmdSelectDatosFacturacionEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        ' The two LEFT JOINs keep the entity row even with no person or organism row, so Nif comes
        ' back whenever datos_entidades_entidades has the id. coalesce prefers the person's Nombre
        ' over the organism's. For example, an entity with only an organism row returns its Nif,
        ' the organism name and NULL in both Apellido columns, while an unknown id returns no row.
        Dim dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT de.Nif, coalesce(p.Nombre, o.Nombre) AS Nombre, p.Apellido1, p.Apellido2 " &
            "FROM datos_entidades_entidades de LEFT JOIN datos_entidades_personas p ON p.id_entidad = de.id_entidad " &
            "LEFT JOIN datos_entidades_organismos o ON o.id_entidad = de.id_entidad WHERE de.id_entidad = @id_entidad")
        ' The id is bound as @id_entidad on a parameter made by the command itself, so the SQL
        ' text stays fixed and the value travels separately from it.
        Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
        dbParam.ParameterName = "@id_entidad"
        dbParam.Value = iIdEntidad
        dbCmd.Parameters.Add(dbParam)
        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns an INSERT command for one billing-data row keyed by case, document and entity,
    ''' stamped with the current time and the upper-cased user. Values follow the column order of
    ''' the INSERT, not the parameter order. A Nothing sUsuario makes ToUpper throw, which ends in
    ''' LogSavedException; the other strings reach FromString as given.
    ''' </summary>
    Public Function dbCmdInsertDatosFacturacionOtrosProfesionales(ByVal iIdExpediente As Integer _
                                  , ByVal iIdDocumento As Integer _
                                  , ByVal iEntidad As Integer _
                                  , ByVal scifnif As String _
                                  , ByVal sNombre As String _
                                  , ByVal sApellido1 As String _
                                  , ByVal sApellido2 As String _
                                  , ByVal sDireccion As String _
                                  , ByVal sCP As String _
                                  , ByVal sMunicipio As String _
                                  , ByVal sProvincia As String _
                                  , ByVal sTelefono As String _
                                  , ByVal sMail As String _
                                  , ByVal sPais As String _
                                  , ByVal sUsuario As String) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbSql = New StringBuilder(991)

            ' The column list fixes the order that the VALUES below must follow one for one.
            sbSql.Append("INSERT INTO dynamicsnav..[TORTAFEN$TORTAFEN Datos Facturacion] ( [Id Expediente],[Id Documento],[Id Entidad] ")
            sbSql.Append(", [Nombre] , [Apellido1], [Apellido2], [Direccion]")
            sbSql.Append(", [Municipio] ,[C_P_] , [Telefono] , [CIF_NIF],[Email] , [Provincia],[Pais] ")
            sbSql.Append(", [Última modificación fecha] ,  [Última modificación usuario] )")
            sbSql.Append(" VALUES ( " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iEntidad))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sNombre))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sApellido1))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sApellido2))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sDireccion))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sMunicipio))
            ' [C_P_] comes after [Municipio] in the column list, so sCP is appended after
            ' sMunicipio even though it precedes it among the parameters.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sCP))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sTelefono))
            ' scifnif belongs to [CIF_NIF], the eleventh column, which is why it is appended here
            ' and not right after iEntidad, where it sits among the parameters.
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(scifnif))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sMail))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sProvincia))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sPais))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromDate(Now))
            sbSql.Append("," & Database.Item("DBCentralNavision").QueryLiteral.FromString(sUsuario.ToUpper) & ")")

            dbCmd = Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            sbSql = Nothing

        End Try

        ' Reached only on success; the Catch always rethrows.
        Return dbCmd

    End Function


    ''' <summary>
    ''' Returns a command reading the valor column of expedientes_atributos for one case and one
    ''' attribute. It filters only on that pair, so the result can have no row, one row or, if the
    ''' table repeats the pair, several; picking among them is left to the caller.
    ''' </summary>
    Public Function dbCmdSelectExpedienteAtributoValor(ByVal iIdExpediente As Integer, ByVal iIdAtributo As Integer) As IDbCommand

        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(206)
            sbSql.Append("SELECT valor ")
            sbSql.Append(" FROM expedientes_atributos ")
            sbSql.Append(" WHERE ")
            ' Literals come from DBCentral, the entry that also creates the command.
            sbSql.Append(" id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND id_atributo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAtributo))

            Return Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmdSelectExpedienteAtributoValor Is Nothing Then
                dbCmdSelectExpedienteAtributoValor.Dispose()
                dbCmdSelectExpedienteAtributoValor = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            sbSql = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns a command that deletes the billing-data rows matching entity, case and document
    ''' together. The function has no As clause, so it is typed as Object: callers receive the
    ''' IDbCommand as an Object and need a cast or late binding to use it as a command.
    ''' </summary>
    Public Function dbCmdDeleteDatosFacturacionOtrosProfesionales(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdentidad As Integer)

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSql = New StringBuilder(128)
            ' Uses the DELETE table FROM table WHERE form. Every row holding all three keys is
            ' removed, and matching no row is not an error at this level.
            sbSql.Append(" delete dynamicsnav..[TORTAFEN$TORTAFEN Datos Facturacion] from dynamicsnav..[TORTAFEN$TORTAFEN Datos Facturacion] ")
            sbSql.Append(" WHERE [Id Entidad] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdentidad))
            sbSql.Append(" AND [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))

            ' Created on DBCentralNavision, the same entry that formatted the three key literals.
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns a command deleting File Concept rows by concept id. Like the billing-data delete, it
    ''' has no As clause and so returns Object.
    ''' </summary>
    Public Function dbCmdDeleteConceptoEconomicoNav(ByVal iIdConcepto As Integer)

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSql = New StringBuilder(128)
            sbSql.Append(" delete dynamicsnav..[TORTAFEN$TORTAFEN File Concept] from dynamicsnav..[TORTAFEN$TORTAFEN File Concept] ")
            ' The filter is on [Id Concepto Económico] alone, so every row with that id goes;
            ' Numero, which the insert fills with the same id, is not consulted.
            sbSql.Append(" WHERE [Id Concepto Económico] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdConcepto))

            dbCmd = Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns a command listing File Concept rows with columns renamed to names such as
    ''' id_concepto, id_Delegacion and Importe_Irpf, plus a constant NULL id_concepto_relacionado,
    ''' so callers can read them by those aliases. Passing -1 for either id drops that filter, and a
    ''' non-empty sFiltro adds one more condition.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicosDocumentoNav(ByVal iIdExpediente As Integer, iIdDocumento As Integer, ByVal sFiltro As String) As IDbCommand

        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(222)
            sbSql.Append("SELECT c.[Id Concepto Económico] as id_concepto, c.[Delegación tramitación] as id_Delegacion, c.[Delegación ingreso] as Id_Delegacion_Economica, c.[Id Tipo Concepto] as id_tipo_concepto, c.[Id Entidad Emisora] as Id_Entidad_Emisora    ")
            sbSql.Append(" ,c.[Id Entidad Destino] as Id_Entidad_Destino,c.Descripción,c.Importe, c.[Importe IRPF] as Importe_Irpf, c.[Importe IVA] as Iva ")
            sbSql.Append(" ,c.[Estatus Concepto] as Estatus_Concepto, c.[Fecha Concepto] as Fecha,null as id_concepto_relacionado,c.[Última modificación fecha], c.[Última modificación usuario] ")
            sbSql.Append("  , [Id Expediente] as Id_Expediente, [Id documento] as Id_Documento,[Identificador Concepto] as Identificador,  Automatico,c.[Importe a Registrar],c.Numero,c.Estado ")
            sbSql.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept] c  ")
            ' [Id Expediente]>0 is the base condition, so rows with zero or negative case ids
            ' never appear, and each optional condition can be joined with a plain AND. Example:
            ' iIdExpediente = -1, iIdDocumento = 7 and an empty sFiltro give WHERE [Id
            ' Expediente]>0 AND [Id Documento] = 7.
            sbSql.Append(" WHERE [Id Expediente]>0")
            If iIdExpediente <> -1 Then
                sbSql.Append(" AND [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            End If
            If iIdDocumento <> -1 Then
                sbSql.Append(" AND [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            End If
            ' sFiltro goes into the SQL as written, so it must be a complete boolean expression
            ' over this table, using alias c or bare column names, with its literals already
            ' formatted. An empty sFiltro adds nothing, and so does Nothing, which Visual Basic
            ' compares as equal to "".
            If sFiltro <> "" Then
                sbSql.Append(" AND ")
                sbSql.Append(sFiltro)
            End If
            Return Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmdSelectConceptoEconomicosDocumentoNav Is Nothing Then
                dbCmdSelectConceptoEconomicosDocumentoNav.Dispose()
                dbCmdSelectConceptoEconomicosDocumentoNav = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            sbSql = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command listing only the ids of File Concept rows in status 'A' for a case and
    ''' document. It uses the same -1 convention and [Id Expediente]&gt;0 base as
    ''' dbCmdSelectConceptoEconomicosDocumentoNav, and an empty result means no such row.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicosDocumentoParaValidar(ByVal iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(222)
            sbSql.Append("SELECT c.[Id Concepto Económico] as id ")
            sbSql.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept] c  ")
            sbSql.Append(" WHERE [Id Expediente]>0")
            If iIdExpediente <> -1 Then
                sbSql.Append(" AND [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            End If
            If iIdDocumento <> -1 Then
                sbSql.Append(" AND [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            End If

            ' Appended after the optional filters, so the status condition applies whichever of
            ' them are present.
            sbSql.Append(" AND [Estatus Concepto]='A'")

            Return Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmdSelectConceptoEconomicosDocumentoParaValidar Is Nothing Then
                dbCmdSelectConceptoEconomicosDocumentoParaValidar.Dispose()
                dbCmdSelectConceptoEconomicosDocumentoParaValidar = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            sbSql = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns an UPDATE command rewriting the main fields of every File Concept row with the given
    ''' [Id Concepto Económico]. Columns missing from the SET list, such as Numero, [Id Expediente],
    ''' [Id Documento] and the flags written at insert, keep their values. sUsuario is stored as
    ''' given, without upper-casing.
    ''' </summary>
    Public Function dbCmdUpdateConceptoEconomicoNav(ByVal iIdConcepto As Integer _
                                       , ByVal iIdTipoConcepto As Integer _
                                        , ByVal iIdEntidadEmisora As Integer _
                                        , ByVal iIdEntidadDestino As Integer _
                                        , ByVal sDescripcion As String _
                                        , ByVal dImporte As Double _
                                        , ByVal dImporteIrpf As Double _
                                        , ByVal dIva As Double _
                                        , ByVal sConceptoEstatus As String _
                                        , ByVal dtFecha As Date _
                                        , ByVal sUsuario As String) As IDbCommand

        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(991)
            sbSql.Append("UPDATE dynamicsnav..[TORTAFEN$TORTAFEN File Concept] SET ")
            sbSql.Append(" [Id Entidad Emisora] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadEmisora))
            sbSql.Append(",[Id Tipo Concepto] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdTipoConcepto))
            sbSql.Append(",[Id Entidad Destino] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdEntidadDestino))
            sbSql.Append(", Descripción = " & Database.Item("DBCentralNavision").QueryLiteral.FromString(sDescripcion))
            sbSql.Append(",Importe  = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dImporte))
            sbSql.Append(",[Importe IVA]  = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dIva))
            sbSql.Append(",[Importe IRPF]  = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(dImporteIrpf))
            sbSql.Append(",[Estatus Concepto] = " & Database.Item("DBCentralNavision").QueryLiteral.FromString(sConceptoEstatus))
            sbSql.Append(",[Fecha Concepto] = " & Database.Item("DBCentralNavision").QueryLiteral.FromDate(dtFecha))
            sbSql.Append(",[Última modificación fecha] = " & Database.Item("DBCentralNavision").QueryLiteral.FromDate(Now))            'debe ser la fecha actual del sistema BELLAREX
            sbSql.Append(",[Última modificación usuario] = " & Database.Item("DBCentralNavision").QueryLiteral.FromString(sUsuario))
            ' The WHERE uses the concept id only; if no row matches, the command affects zero rows
            ' and nothing here reports it.
            sbSql.Append("  WHERE [Id Concepto Económico]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdConcepto))

            Return Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmdUpdateConceptoEconomicoNav Is Nothing Then
                dbCmdUpdateConceptoEconomicoNav.Dispose()
                dbCmdUpdateConceptoEconomicoNav = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            sbSql = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns an UPDATE command that sets only [Id informativo] on the rows with the given concept
    ''' id. Every other column is left unchanged, including the last-modification date and user.
    ''' </summary>
    Public Function dbCmdUpdateConceptoEconomicoIdInformacion(ByVal iIdConcepto As Integer _
                                       , ByVal iIdInformacion As Integer) As IDbCommand

        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(991)
            sbSql.Append("UPDATE dynamicsnav..[TORTAFEN$TORTAFEN File Concept] SET ")
            sbSql.Append(" [Id informativo] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdInformacion))
            sbSql.Append("  WHERE [Id Concepto Económico]= " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdConcepto))

            Return Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)

        Catch expException As Exception

            'Libero la conexión
            If Not dbCmdUpdateConceptoEconomicoIdInformacion Is Nothing Then
                dbCmdUpdateConceptoEconomicoIdInformacion.Dispose()
                dbCmdUpdateConceptoEconomicoIdInformacion = Nothing
            End If

            'Inserto el error en el log de errores
            LogServer.SaveErrorInLogFile(expException)

            'Elevo el error para que el formulario lo capture posteriormente
            Throw New LogSavedException

        Finally

            ' Runs after both the return and the rethrow, dropping only the local builder
            ' reference.
            sbSql = Nothing

        End Try

    End Function

#End Region

End Module
