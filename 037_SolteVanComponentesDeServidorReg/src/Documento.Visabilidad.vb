Imports SolteVan.ComponentesDeServidor.UtilidadesParaDocumentos

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Métodos Públicos"

    ''' <summary>
    ''' bDocumentoObligatorio
    ''' obtiene si el tipo de documento es obligatorio o no
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function bDocumentoObligatorio(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim oCmd As IDbCommand
        Dim oDS As DataSet
        Dim blnretorno As Boolean

        Try
            oDS = New DataSet
            oCmd = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDS, "TipoDocumento")

            If Not oDS Is Nothing AndAlso oDS.Tables.Count > 0 AndAlso oDS.Tables(0).Rows.Count > 0 Then
                ' Only a value of exactly 1 makes the type mandatory. A missing row, a null or
                ' any other value gives False.
                If oDS.Tables(0).Rows(0)("obligatorio") IsNot DBNull.Value AndAlso CInt(oDS.Tables(0).Rows(0)("obligatorio")) = 1 Then
                    blnretorno = True
                End If
            End If

            Return blnretorno
        Catch ex As Generic.Log.LogSavedException
            ' Exceptions that were already logged are rethrown as they are, so they are not
            ' logged twice. Any other exception is logged below and replaced by a
            ' LogSavedException, so callers only see that type. The same pattern repeats in
            ' every method here.
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not oCmd Is Nothing Then oCmd.Dispose()
            oDS = Nothing
        End Try
    End Function

    ''' <summary>
    ''' bDocumentoBasicoPrevio
    ''' Descripción: comprueba que existe el documento básico previo asociado al expediente o a su antecedente
    ''' </summary>
    ''' <param name="sCodExpediente"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function bDocumentoBasicoPrevio(ByVal sCodExpediente As String, ByVal iIdExpediente As Integer) As Boolean
        Dim oCmd As IDbCommand
        Dim oDS As DataSet

        Dim Ids(1) As Integer
        Dim iAntecedente As Integer
        Dim oexp As Expediente

        Try
            'Si esta visado el documento básico asociado al expediente (actual)
            oCmd = Consultas.dbCmdSelectDocumentoBasicoPrevio(iIdExpediente)
            ' The current expediente is checked first and returns at once on a match. The
            ' antecedent lookup runs only when nothing is found here.
            If Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(oCmd) > 0 Then Return True

            oexp = New Expediente
            Ids = oexp.GetIdsExpedienteCodigoYAntecedente(sCodExpediente)
            ' Ids(1) holds the antecedent id, and 0 or less means none. Only that direct
            ' antecedent is checked, never its own antecedent.
            iAntecedente = Ids(1)

            'Se toma el expediente antecedente
            If iAntecedente > 0 Then
                oCmd = Consultas.dbCmdSelectDocumentoBasicoPrevio(iAntecedente)
                If Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(oCmd) > 0 Then Return True
            End If
            Return False


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not oCmd Is Nothing Then oCmd.Dispose()
            oDS = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Function bExisteDocumentoDeDireccionConEfectosFacturadosOGeneradosEnExpediente devuelve True si existen documentos de dirección en el expediente con efectos facturados o no.
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <returns>True si existen documentos de dirección en el expediente con efectos facturados o no.</returns>
    Public Function bExisteDocumentoDeDireccionConEfectosFacturadosOGeneradosEnExpediente(ByVal iIdExpediente As Integer) As Byte
        Dim oCmd As IDbCommand
        Dim oDS As New DataSet
        Dim odRow As DataRow
        Dim Ids(1) As Integer
        Dim iAntecedente As Integer
        Dim oexp As Expediente
        Dim sData As String
        Dim ret As Byte
        Dim oConceptos As New ConceptosEconomicos

        Try
            'se tiene en cuenta lo visados y lo previos positivamente
            sData = (48).ToString
            oCmd = Consultas.dbCmdSelectDocumentosPreviosVisados(iIdExpediente, sData)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDS, "Direcciones")

            'Visados+previos
            oexp = New Expediente
            Ids = oexp.GetIdsExpedienteCodigoYAntecedente(oexp.DameExpedienteCodigo(iIdExpediente))

            iAntecedente = Ids(1)

            ' Ids(1) holds the antecedent id, and 0 or less means there is none. Only that one
            ' level is searched, not the antecedent's own antecedent.
            If iAntecedente > 0 Then
                ' Uses the same table name as the first load, since the loops below read only
                ' "Direcciones".
                oCmd = Consultas.dbCmdSelectDocumentosPreviosVisados(iAntecedente, sData)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDS, "Direcciones")
            End If

            ' Billed concepts are searched across all rows before any generated ones. So 1
            ' wins over 2 even when a generated concept sits in an earlier row.
            For Each odRow In oDS.Tables("Direcciones").Rows
                If oConceptos.bHayConceptosCobradosEnDocumentoNav(odRow.Item("id_expediente"), odRow.Item("id_documento"), -1, -1, False, False, False) Then
                    ret = 1
                    Exit For
                End If
            Next

            If ret = 0 Then
                For Each odRow In oDS.Tables("Direcciones").Rows
                    If oConceptos.bHayConceptosGeneradosEnDocumento(odRow.Item("id_expediente"), odRow.Item("id_documento")) Then
                        ret = 2
                        Exit For
                    End If
                Next
            End If

            ' Returns 0 when no row has concepts and 1 when at least one has billed concepts.
            ' It returns 2 when none are billed but at least one has generated concepts. The
            ' type is Byte, not Boolean.
            Return ret

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oConceptos = Nothing
            If Not oCmd Is Nothing Then oCmd.Dispose()
            oDS = Nothing
        End Try
    End Function
#End Region

#Region "Comprobar Visabilidad Documento"
    ''' <summary>
    ''' bComprobarDocumentoVigente
    ''' Descripción: Comprueba si el documento especificado esta vigente, devolviendo valor True o False según sea el caso 
    ''' </summary> 
    ''' <param name="iIdExpediente"></param> 
    ''' <param name="iIdDocumento"></param> 
    ''' <returns>Devuelve un Boolean</returns> 
    ''' <remarks></remarks> 

    Public Function bComprobarDocumentoVigente(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim oDs As New DataSet
        Dim oCmd As IDbCommand
        Dim datefechaentrada As Date
        Dim datefechainicio As Date
        Dim datefechafinal As Date
        Dim bVigente As Boolean

        Try
            ' Starts as valid, so a document type with no row or no fecha_final is never
            ' reported as expired.
            bVigente = True
            oCmd = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Documento")
            If oDs.Tables("Documento").Rows.Count > 0 Then
                datefechaentrada = oDs.Tables("Documento").Rows(0).Item("fecha_entrada")
            End If
            oCmd = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento)
            ' Both queries fill the same DataSet, each under its own table name.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "TipoDocumento")
            If oDs.Tables("TipoDocumento").Rows.Count > 0 Then
                datefechainicio = oDs.Tables("TipoDocumento").Rows(0).Item("fecha_inicial")
                If Not oDs.Tables("TipoDocumento").Rows(0).Item("fecha_final") Is DBNull.Value Then
                    datefechafinal = oDs.Tables("TipoDocumento").Rows(0).Item("fecha_final")
                    ' Date.Compare above 0 means the entry date is strictly after the end
                    ' date, so an entry exactly on the end date is still valid. With no
                    ' Documento row the entry date keeps Date's default of 1 January of year
                    ' 1, so it is never past the end date.
                    If Date.Compare(datefechaentrada, datefechafinal) > 0 Then bVigente = False
                End If
                ' These overrides run after the expiry check, so they win over it.
                ' TORNERA chooses the flag that applies: siempre_activo_gestion
                ' outside that mode, siempre_activo_estudio inside it. Only a value of 1
                ' forces validity.
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso Not oDs.Tables("TipoDocumento").Rows(0).Item("siempre_activo_gestion") Is DBNull.Value AndAlso oDs.Tables("TipoDocumento").Rows(0).Item("siempre_activo_gestion") = 1 Then
                    bVigente = True
                End If
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso Not oDs.Tables("TipoDocumento").Rows(0).Item("siempre_activo_estudio") Is DBNull.Value AndAlso oDs.Tables("TipoDocumento").Rows(0).Item("siempre_activo_estudio") = 1 Then
                    bVigente = True
                End If
                ' Outside TORNERA mode, title type 95 is treated as valid whatever
                ' the dates.
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso oDs.Tables("TipoDocumento").Rows(0).Item("id_tipo_documento_titulo") = 95 Then
                    bVigente = True
                End If
            End If
            Return bVigente
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oDs = Nothing
            oCmd = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Compruebma si el documento ha cambiado su estado en sus tipos de modificaciones
    ''' </summary>
    ''' <param name="iIdExpediente">Expediente que se esta consultando</param>
    ''' <param name="iIdDocumento">Documento que se esta consultando</param>
    ''' <param name="dTableTiposModificaciones">Datatable que contiene el estado guardado hasta el momento</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CompruebaCambioTiposModificaciones(ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByRef dTableTiposModificaciones As DataTable) As Integer

        Dim oCmd As IDbCommand
        Dim oDs As DataSet
        Dim bConHonorarios As Boolean

        Try
            oDs = New DataSet
            oCmd = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Tipos_Modificaciones")

            'Si han cambiado los datos de los técnicos 
            If dTableTiposModificaciones.Rows.Count > 0 And oDs.Tables("Tipos_Modificaciones").Rows.Count > 0 Then
                ' A change is detected when modificaciones or afectan_edificacion differ, or
                ' when the stored requerido_administracion is null. OrElse stops before a
                ' DBNull is compared with the saved value.
                If dTableTiposModificaciones.Rows(0).Item("modificaciones") <> oDs.Tables("Tipos_Modificaciones").Rows(0).Item("modificaciones") _
                    Or dTableTiposModificaciones.Rows(0).Item("Afectan_Edificacion") <> oDs.Tables("Tipos_Modificaciones").Rows(0).Item("afectan_edificacion") _
                    Or (oDs.Tables("Tipos_Modificaciones").Rows(0).Item("requerido_administracion") Is DBNull.Value OrElse dTableTiposModificaciones.Rows(0).Item("requerido_administracion") <> oDs.Tables("Tipos_Modificaciones").Rows(0).Item("requerido_administracion")) Then

                    'Comprobamos si el docuemento tiene precio final de honorarios
                    oCmd = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
                    Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Honorarios")

                    'Tiene honorarios de precio final
                    If oDs.Tables("Honorarios").Rows.Count > 0 AndAlso Not oDs.Tables("Honorarios").Rows(0).Item("Precio_final") Is DBNull.Value Then
                        bConHonorarios = True
                    End If

                    'Comprobamos que ha estado al menos una vez con el estado de Visado en la tabla estados_documentos para aplicar los cambios
                    'Sino ha estado e importe es 0, se podra cambiar su estado
                    Dim bConVisado As Boolean = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico)

                    ' The caller's table is overwritten only when the document was technically
                    ' approved at some point or has a final fee price. Otherwise the pending
                    ' values are kept. The table is ByRef and is changed in place.
                    If bConVisado Or bConHonorarios Then
                        ' All seven columns are copied from the database, including ones that
                        ' took no part in the comparison above.
                        dTableTiposModificaciones.Rows(0).Item("nuevo_documento") = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("nuevo_documento")

                        dTableTiposModificaciones.Rows(0).Item("modificaciones") = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("modificaciones")
                        dTableTiposModificaciones.Rows(0).Item("Afectan_Edificacion") = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("afectan_edificacion")
                        dTableTiposModificaciones.Rows(0).Item("No_Afectan_Edificacion") = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("No_Afectan_Edificacion")
                        dTableTiposModificaciones.Rows(0).Item("Documentacion_Adicional") = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("Documentacion_Adicional")
                        dTableTiposModificaciones.Rows(0).Item("sustancial") = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("sustancial")
                        dTableTiposModificaciones.Rows(0).Item("requerido_administracion") = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("requerido_administracion")

                    End If

                End If


            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDs = Nothing
            oCmd = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compruebma si el documento ha cambiado su estado en sus tipos de modificaciones
    ''' </summary>
    ''' <param name="iIdExpediente">Expediente que se esta consultando</param>
    ''' <param name="iIdDocumento">Documento que se esta consultando</param>
    ''' <param name="EsNuevo">Parametro asociado a la difinicion del documento </param>
    ''' <param name="EsCorreccionBasica">Parametro asociado a la difinicion del documento </param>
    ''' <param name="EsCorreccionSustancial">Parametro asociado a la difinicion del documento </param>
    ''' <param name="EsRequeridoAdministracion">Parametro asociado a la difinicion del documento </param>
    ''' <returns>Devuelve 0 si no se pueden aplicar los cambios, 1 si no hay cambios y 2 si se permite el cambio</returns>
    ''' <remarks></remarks>
    Private Function WebCeCompruebaCambioTiposModificaciones(ByVal iIdExpediente As Integer, _
                                                         ByVal iIdDocumento As Integer, _
                                                         ByRef EsNuevo As Byte, _
                                                         ByRef EsCorreccionBasica As Byte, _
                                                         ByRef EsCorreccionSustancial As Byte, _
                                                         ByRef EsRequeridoAdministracion As Byte, _
                                                         ByRef iEnvioAdministracion As Byte) As Byte

        Dim oCmd As IDbCommand
        Dim oDs As DataSet

        Try
            oDs = New DataSet
            oCmd = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Tipos_Modificaciones")

            ' Only row 0 and only three flags are compared. EsNuevo and iEnvioAdministracion
            ' play no part in choosing 0, 1 or 2.
            If EsCorreccionBasica <> oDs.Tables("Tipos_Modificaciones").Rows(0).Item("no_afectan_edificacion") _
               Or EsCorreccionSustancial <> oDs.Tables("Tipos_Modificaciones").Rows(0).Item("afectan_edificacion") _
               Or (oDs.Tables("Tipos_Modificaciones").Rows(0).Item("requerido_administracion") Is DBNull.Value OrElse EsRequeridoAdministracion <> oDs.Tables("Tipos_Modificaciones").Rows(0).Item("requerido_administracion")) Then

                'Comprobamos que ha estado al menos una vez con el estado de Visado en la tabla estados_documentos para aplicar los cambios
                'Sino ha estado e importe es 0, se podra cambiar su estado
                Dim bConVisado As Boolean = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.AprobadoTecnico)
                ' Either state is enough, so a document that was scale-assessed but never
                ' technically approved is also held to its stored values.
                Dim bConBaremado As Boolean = ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Baremado)

                ' If the document has ever reached either the technically approved or the
                ' scale-assessed state, the stored modification type is kept and 0 is
                ' returned. Otherwise 2 is returned and the ByRef values stay as the caller
                ' sent them.
                If bConVisado Or bConBaremado Then
                    ' The caller's ByRef values are overwritten with the stored ones, so on
                    ' result 0 the caller holds the database values, not the requested ones. A null
                    ' requerido_administracion leaves the caller's value in place.
                    EsNuevo = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("nuevo_documento")
                    EsCorreccionSustancial = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("afectan_edificacion")
                    EsCorreccionBasica = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("No_Afectan_Edificacion")
                    If Not oDs.Tables("Tipos_Modificaciones").Rows(0).Item("requerido_administracion") Is DBNull.Value Then
                        EsRequeridoAdministracion = oDs.Tables("Tipos_Modificaciones").Rows(0).Item("requerido_administracion")
                    End If
                    Return 0
                Else
                    'Aun no ha pasado por visado y se permite el cambio
                    Return 2
                End If
            Else
                Return 1
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDs = Nothing
            oCmd = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compruebma si el documento ha cambiado su estado en sus tipos de modificaciones
    ''' </summary>
    ''' <param name="dTableMensajesProcesado">Parametro con los mensajes de observaciones que no dejan eliminar el documento al valor original </param>
    ''' <param name="bHayIncidenciasQueImpidenOperacion"> bHayIncidenciasQueImpidenOperacion</param>
    ''' <param name="bIgnorarObservaciones"></param>
    ''' <param name="iIdioma">IdiomaCliente</param>
    ''' <param name="iIdEntidadPropietario"></param>
    ''' <param name="iIdExpediente">IdExpediente</param>
    ''' <param name="iIdTrabajo">Documento que se esta consultando</param>
    ''' <param name="EsNuevo">Parametro asociado a la difinicion del documento </param>
    ''' <param name="EsCorreccionBasica">Parametro asociado a la difinicion del documento </param>
    ''' <param name="EsCorreccionSustancial">Parametro asociado a la difinicion del documento </param>
    ''' <param name="EsRequeridoAdministracion">Parametro asociado a la difinicion del documento </param>
    ''' <returns>Devuelve True si se permite el cambio</returns>
    ''' <remarks></remarks>
    Private Function WebCeCompruebaCambioTiposModificaciones(ByRef dTableMensajesProcesado As DataTable, _
                                                             ByRef bHayIncidenciasQueImpidenOperacion As Boolean, _
                                                             ByVal bIgnorarObservaciones As Boolean, _
                                                             ByVal iIdioma As Byte, _
                                                             ByVal iIdEntidadPropietario As Integer, _
                                                             ByVal iIdExpediente As Integer, _
                                                             ByVal iIdTrabajo As Integer, _
                                                             ByRef EsNuevo As Byte, _
                                                             ByRef EsCorreccionBasica As Byte, _
                                                             ByRef EsCorreccionSustancial As Byte, _
                                                             ByRef EsRequeridoAdministracion As Byte, _
                                                             ByRef iEnvioAdministracion As Byte) As Boolean
        Try

            ' Maps the 0/1/2 result onto messages. Only case 2 returns True. Cases 0 and 1
            ' leave the Select without a Return, so the function returns the Boolean default
            ' False.
            Select Case WebCeCompruebaCambioTiposModificaciones(iIdExpediente, iIdTrabajo, EsNuevo, EsCorreccionBasica, EsCorreccionSustancial, EsRequeridoAdministracion, iEnvioAdministracion)

                Case 0
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, SolteVan.ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Errores, Generic.Resources.ResourcesPool.GetStringServidor("TextDatosTecnicosConfirmadosCambiosNoAplicables", iIdioma))
                    ' This method never sets the flag back to False, so a flag already raised
                    ' by the caller stays raised.
                    bHayIncidenciasQueImpidenOperacion = True
                Case 1
                    'No hay cambios en tipo de Documento
                Case 2
                    ' The warning is skipped when observations are ignored. Case 2 still
                    ' returns True even when the warning is added and the operation is flagged
                    ' as blocked.
                    If Not bIgnorarObservaciones AndAlso WebCeCompruebaHayTrabajoDatosTecnicos(iIdExpediente, iIdTrabajo) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, SolteVan.ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Avisos, Generic.Resources.ResourcesPool.GetStringServidor("TextDatosTecnicosImplicaEliminacionCalculo", iIdioma))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                    Return True
            End Select

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' ObtenerVisabilidadDelDocumento
    ''' Función para devolver si el documento recepcionado es Visable o no ( No entra en Visado ).
    ''' Devuelve True si es Visable y False si no lo es.
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">ID del documento</param>
    ''' <returns>True o False.</returns>
    ''' <remarks></remarks>
    Public Function ObtenerVisabilidadDelDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean

        Const COL_VISA = "visa"

        Dim ods As DataSet
        Dim oCmd As IDbCommand
        Dim res As Boolean

        Try

            ods = New DataSet
            oCmd = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, "TipoDocumento")

            If ods.Tables(0).Rows.Count > 0 Then
                ' A value of 0 means the document does not go through visado. Any other value
                ' means it does.
                If ods.Tables(0).Rows(0).Item(COL_VISA) = 0 Then
                    res = False

                Else
                    res = True

                End If

            Else
                ' With no document type row, the document is treated as going through visado.
                res = True

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            If Not oCmd Is Nothing Then oCmd.Dispose()

        End Try

        Return res

    End Function

    ''' <summary>
    ''' ComprobarTratamientoFisicoDocumento
    ''' Funcion para comprobar que el tipo de documento asigando tiene tratamiento fisico o no.
    ''' Devuelve true si tiene tratamiento false si no;
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">ID del documento</param>
    ''' <returns>True o false.</returns>
    ''' <remarks></remarks>
    Public Function ComprobarTratamientoFisicoDocumento(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer) As Boolean
        Try
            'Comprobamos que no tipo de trabajo no obligue a tratrilo fisicamente
            Return ComprobarTratamientoFisicoDocumento(Nothing, iIdExpediente, iIdDocumento)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Funcion para comprobar que el tipo de documento asigando tiene tratamiento fisico o no.
    ''' Devuelve true si tiene tratamiento false si no;
    ''' </summary>
    ''' <param name="dbTrans">Transaccion</param>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">ID del documento</param>
    ''' <returns>True o false.</returns>
    ''' <remarks></remarks>
    Public Function ComprobarTratamientoFisicoDocumento(ByVal dbTrans As IDbTransaction, _
                                                        ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer) As Boolean
        Try
            Dim bTratamientoFisico As Boolean = False
            Dim Cmd As IDbCommand = Consultas.dbCmdSelectTratamientoFisicoDocumento(iIdExpediente, iIdDocumento)
            ' With no transaction the command runs on its own. Passing the caller's
            ' transaction makes the query run inside it.
            If dbTrans IsNot Nothing Then
                Cmd.Transaction = dbTrans
            End If
            Dim iCodigoScalar As Integer
            iCodigoScalar = CInt(Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(Cmd))
            ' Only a scalar of exactly 1 means physical handling. 0 or any other value gives
            ' False.
            If iCodigoScalar = 1 Then
                bTratamientoFisico = True
            End If

            Return bTratamientoFisico

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Genera un conjunto de datos con los tipos de trabajo y tipos de titulos profesionales asociados a un documento
    ''' </summary>
    ''' <param name="iIdExpediente">Expediente que se esta consultano</param>
    ''' <param name="iIdDocumento">Documento que se esta consultando</param>
    ''' <param name="iIdioma">Idioma seleccionado para mostrar los datos</param>
    ''' <returns>Devuelve un dataset con los tipos de trabajos y los tipos de titulos asociados</returns>
    ''' <remarks></remarks>
    Public Function GetTipoTrabajoTipoTituloDeDocumento(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal iIdioma As Integer) As DataSet
        Dim oCmd As IDbCommand
        Dim oCmdTT As IDbCommand
        Dim oDs As New DataSet

        Try
            oCmd = Consultas.dbCmdSelectTipoTrabajoDocumento(iIdExpediente, iIdDocumento, iIdioma)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Tipos_Documentos_Trabajos_Grupos")

            oCmdTT = Consultas.dbCmdSelectTipoTituloDocumento(iIdExpediente, iIdDocumento, iIdioma)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmdTT, oDs, "Tipos_Documentos_Titulos")

            ' The caller gets both result sets in one DataSet and must read them by these two
            ' table names.
            Return oDs

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Calcula si existe alguna habilitacion en un documento determinado
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">ID del documento</param>
    ''' <returns>True o false si hay habilitacion.</returns>
    ''' <remarks></remarks>
    Public Function HayHabilitadosEnDocumento(ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer) As Boolean
        Try
            ' Runs without a transaction.
            Return HayHabilitadosEnDocumento(Nothing, iIdExpediente, iIdDocumento)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Calcula si existe algun profesional en el expediente determinado
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">ID del documento</param>
    ''' <returns>True o false si hay profesionales.</returns>
    ''' <remarks></remarks>
    Public Function HayProfesionalesEnDocumento(ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer) As Boolean
        Try
            Return HayProfesionalesEnDocumento(Nothing, iIdExpediente, iIdDocumento)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Devuelve si algün técnico en el documento determinado existe alguna entidad con prepago obligatorio
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">ID del documento</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function bHayEntidadesConPagoContadoObligatorioEnDocumento(ByVal iIdExpediente As Integer, _
                                                                      ByVal iIdDocumento As Integer) As Boolean
        Try
            Return bHayEntidadesConPagoContadoObligatorioEnDocumento(Nothing, iIdExpediente, iIdDocumento)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' HayHabilitadosEnDocumento(Integer, Integer, Integer)
    ''' Procedimiento para obtener si un documento tiene habilitados en los técnicos que tiene asociados.
    ''' </summary>
    ''' <param name="dbtrans"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HayHabilitadosEnDocumento(ByVal dbtrans As IDbTransaction, _
                                              ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer) As Boolean

        Dim oCmd As IDbCommand
        Dim oDsColegiados As New DataSet
        Dim cont As Integer

        Try

            'obtenemos los colegiados relacionados con el documento
            'Si existe nos devuelve con el alias DocumentoColegiados
            oDsColegiados.Tables.Add(DameColegiadosDeDocumento(dbtrans, iIdExpediente, iIdDocumento).Tables(0).Copy)
            oDsColegiados.Tables("Colegiados").TableName = "DocumentoColegiados"

            'Comprobamos que el Documento tenga colegiados habilitados
            For cont = 0 To oDsColegiados.Tables("DocumentoColegiados").Rows.Count - 1
                'Se consideran habilitados los colegiados entre 10000 y 19999
                If CInt(oDsColegiados.Tables("DocumentoColegiados").Rows(cont).Item("Id_Colegiado_Actual")) >= 10000 AndAlso Not CInt(oDsColegiados.Tables("DocumentoColegiados").Rows(cont).Item("Id_Colegiado_Actual")) > 19999 Then

                    Return True
                End If
            Next
            Return False


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Calcula si existe algun profesional en el expediente determinado
    ''' </summary>
    ''' <param name="dbtrans">Transaccion</param>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">ID del documento</param>
    ''' <returns>True o false si hay profesionales.</returns>
    ''' <remarks></remarks>
    Public Function HayProfesionalesEnDocumento(ByVal dbtrans As IDbTransaction, _
                                                ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer) As Boolean

        Dim oCmd As IDbCommand
        Dim oDsProfesionales As New DataSet


        Try

            oCmd = Consultas.dbCmdSelectProfesionalesDocumento(iIdExpediente, iIdDocumento)
            ' Assigned even when Nothing, which leaves the command outside any transaction.
            ' The overloads without a transaction pass Nothing.
            oCmd.Transaction = dbtrans
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDsProfesionales, "DocumentosProfesionales")

            ' Any returned row counts as having professionals, and no column is inspected.
            If oDsProfesionales.Tables("DocumentosProfesionales").Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Calcula si existe alguna habilitacion en un documento determinado
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Id del objeto workflow</param>
    ''' <returns>True o false si hay habilitacion.</returns>
    ''' <remarks></remarks>
    Public Function HayHabilitadosEnDocumento(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Dim oCmd As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim oDs As DataSet

        Try
            oDs = New DataSet
            oCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "InfoFromWorkflow")
            ' With no row, both ids stay 0 and the check still runs with them instead of
            ' failing.
            If oDs.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = oDs.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = oDs.Tables(0).Rows(0).Item("id_documento")
            End If
            ' Calls the two-argument overload, which runs without a transaction.
            Return HayHabilitadosEnDocumento(iIdExpediente, iIdDocumento)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDs = Nothing
        End Try
    End Function

#End Region

End Class
