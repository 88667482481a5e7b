' Exposes price and complexity calculations for an expediente's technical data, with private
' helpers that read single values for a document title type from the DBCentral database. Each
' public web entry point follows the same order: load language resources, build a messages table,
' run validations that raise a shared error flag, calculate only while that flag stays clear, and
' append a copy of the messages table to the returned DataSet in Finally. The database helpers and
' CompruebaYCalculaSiEsComplejidadFija log unexpected exceptions once and rethrow them as
' LogSavedException. The web entry points catch them and turn them into message rows.
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.ServiceComponents

Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject

#Region "Venado"

    ''' <summary>
    ''' Returns the difficulty value for a document title type as a scalar from DBCentral. A
    ''' LogSavedException is rethrown untouched, so an error already logged further down is not
    ''' logged twice. Any other exception is logged here and replaced by a new LogSavedException.
    ''' </summary>
    Private Function dCompruebaTipoDocumentoDificultadValor(ByVal iIdTipoTituloDocumento As Integer) As Double
        Dim odsTitulos As DataSet
        Dim ocmdCommand As IDbCommand
        Dim bErrorControlado As Boolean

        Try
            odsTitulos = New DataSet

            ocmdCommand = dbCmdSelectTiposDocumentosTitulosDificultadValor(iIdTipoTituloDocumento)

            dCompruebaTipoDocumentoDificultadValor = Database.Item(Constantes.DBCentral).GetScalarFromQuery(ocmdCommand)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Returns the complexity multiplier for a document title type without a date filter, with the
    ''' same logging and rethrow pattern as the difficulty lookup above.
    ''' </summary>
    Private Function dCompruebaTipoDocumentoMultiplicarodComplejidadValor(ByVal iIdTipoTituloDocumento As Integer) As Double
        Dim odsTitulos As DataSet
        Dim ocmdCommand As IDbCommand
        Dim bErrorControlado As Boolean

        Try
            odsTitulos = New DataSet

            ocmdCommand = dbCmdSelectTiposDocumentosTitulosMultiplicadorComplejidadValor(iIdTipoTituloDocumento)

            dCompruebaTipoDocumentoMultiplicarodComplejidadValor = Database.Item(Constantes.DBCentral).GetScalarFromQuery(ocmdCommand)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Date-aware overload: the date is handed to the command builder, so the multiplier can depend
    ''' on when the document was filed. The connection is picked with the literal "DBCentral" key
    ''' rather than the Constantes value.
    ''' </summary>
    Private Function dCompruebaTipoDocumentoMultiplicarodComplejidadValor(ByVal iIdTipoTituloDocumento As Integer, ByVal dtFecha As Date) As Double
        Dim odsTitulos As DataSet
        Dim ocmdCommand As IDbCommand
        Dim bErrorControlado As Boolean

        Try
            odsTitulos = New DataSet

            ocmdCommand = dbCmdSelectTiposDocumentosTitulosMultiplicadorComplejidadValor(iIdTipoTituloDocumento, dtFecha)

            dCompruebaTipoDocumentoMultiplicarodComplejidadValor = Database.Item("DBCentral").GetScalarFromQuery(ocmdCommand)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Swaps DBNull for the given replacement string and returns every other value unchanged.
    ''' Because IsDBNull(Nothing) is False, a Nothing argument is returned as Nothing, not replaced.
    ''' </summary>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As Object
        If IsDBNull(objeto) Then
            Return ValorSiEsNulo
        Else
            Return objeto
        End If
    End Function
    ''' <summary>
    ''' Decides whether the document's calculation uses a fixed complexity and stores complexity and
    ''' price through ActualizaComplejidad inside the caller's transaction. It returns False without
    ''' writing anything when the entry date is set and falls before the
    ''' FechaEntradaNuevoCalculoComplejidad app setting. oFS is typed Object, so its members are
    ''' resolved late, at run time.
    ''' </summary>
    Public Function CompruebaYCalculaSiEsComplejidadFija(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Boolean
        Dim oDocumento As New Documento
        Dim oFS As Object
        Dim bEsComplejidadFija As Boolean
        Dim oDatosTecnicos As DatosTecnicos

        Dim odtFechaEntrada As Date
        Dim dComplejidad As Double
        Dim dPrezo As Double
        Dim dPEM As Double

        Try
            'Se obtiene la fecha de entrada del expediente
            odtFechaEntrada = oDocumento.DameValorCampoEnDocumento(dbTrans, iIdExpediente, iIdDocumento, "fecha_entrada")

            'Se obtiene una instancia al objeto datos tecnicos
            oFS = InstanciaClaseDatosTecnicos(dbTrans, iIdExpediente, iIdDocumento, odtFechaEntrada)


            '-Comprobamos si la fecha de entrada se ha quedado a nulo, es decir, el expediente es futuro
            If odtFechaEntrada.Equals(DateTime.MinValue) OrElse odtFechaEntrada >= CDate(Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad")) Then

                'Obtener los valores de la tabla tiposclave del documento
                oFS.DDBBTiposClaveConfigConexionSqlServer = "DBCentral"
                ' Both connection properties must point to DBCentral before
                ' CalculoNecesitaDatosTecnicos, Complejidad_Variable or Prezo are read, since
                ' those members take their tiposclave values from that connection.
                oFS.DDBBTiposClaveConfigConexion = "DBCentral"


                'Comprobamos si el calculo NO necesita datos tecnicos (complejidad fija)
                bEsComplejidadFija = Not oFS.CalculoNecesitaDatosTecnicos()

                'Se instancia al componente de datos tecnicos para poder calcular el precio
                oDatosTecnicos = New DatosTecnicos

                'De otra forma se estará en modo complejidad variable
                dComplejidad = oFS.Complejidad_Variable
                ' The price also serves as PEM, so the price and PEM arguments sent to
                ' ActualizaComplejidad are the same value. The complexity is likewise sent twice.
                dPrezo = oFS.Prezo
                dPEM = dPrezo

                ' A real entry date always stores the object's complexity and price, whether the
                ' complexity is fixed or variable. Only an expediente with no date (MinValue)
                ' distinguishes the two: fixed stores the values, variable resets them to zero.
                If Not odtFechaEntrada.Equals(DateTime.MinValue) Then
                    'Se Establecen los nuevos datos tecnicos, en complejidad fija se muestra el mismo precio
                    Call oDatosTecnicos.ActualizaComplejidad(dbTrans, iIdExpediente, iIdDocumento, dComplejidad, dPrezo, dComplejidad, dPEM, New Number(DBNull.Value), sUsuario)
                Else
                    ' Example: no entry date and CalculoNecesitaDatosTecnicos returns True, so
                    ' bEsComplejidadFija is False and the else branch writes 0 for complexity,
                    ' price and PEM.
                    If bEsComplejidadFija Then
                        'Se Establecen los nuevos datos tecnicos, en complejidad fija se muestra el mismo precio
                        Call oDatosTecnicos.ActualizaComplejidad(dbTrans, iIdExpediente, iIdDocumento, dComplejidad, dPrezo, dComplejidad, dPEM, New Number(DBNull.Value), sUsuario)
                    Else
                        ' Zeros the stored figures for a variable-complexity expediente that has
                        ' no date yet, so no price is kept until its technical data is supplied.
                        Call oDatosTecnicos.ActualizaComplejidad(dbTrans, iIdExpediente, iIdDocumento, 0, 0, 0, 0, New Number(DBNull.Value), sUsuario)
                    End If

                End If
            End If

            ' Reached only when no exception occurs. If the date branch was skipped,
            ' bEsComplejidadFija still holds its default, False.
            CompruebaYCalculaSiEsComplejidadFija = bEsComplejidadFija


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
            oFS = Nothing
            oDatosTecnicos = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored technical data and prices of one work after checking that the work can be
    ''' selected. Any failure ends up as a row in the messages table instead of an exception for the
    ''' caller.
    ''' </summary>
    Public Function WebCeGetDatosTecnicosPrecios(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer,
                                                 ByVal bIgnorarObservaciones As Boolean, _
                                                 ByVal iIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As DataSet
        Dim dtProcesado As New DataTable
        Dim dsDatosTecnicos As New DataSet
        Dim bExisteError As Boolean
        Dim oDocumento As New Documento

        Try
            Call CargarRecursosEnIdioma(iIdioma)
            dtProcesado = WebCeMensajesProcesadoGenerarTabla()

            ' The selection check writes its messages into dtProcesado and sets bExisteError,
            ' which gates the data load below.
            Call oDocumento.WebCeComprobacionesSelectTrabajo(dtProcesado, bExisteError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not bExisteError Then
                ' Constraints are switched off so WebCeDameDatosTecnicos can fill tables into the
                ' DataSet without constraint violations being raised while it loads.
                dsDatosTecnicos.EnforceConstraints = False
                Call WebCeDameDatosTecnicos(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dsDatosTecnicos)
            End If

        Catch exLog As LogSavedException
            Call WebCeMensajesProcesadoError(dtProcesado, exLog.Message)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Call WebCeMensajesProcesadoError(dtProcesado, ex.Message)
        Finally
            ' Runs on success and on error alike, so the caller always receives the messages
            ' table. A copy is added, so dtProcesado itself never becomes owned by the returned
            ' DataSet.
            dsDatosTecnicos.Tables.Add(dtProcesado.Copy)

            oDocumento = Nothing
        End Try

        Return dsDatosTecnicos
    End Function
#End Region

#Region "Parametros de Entrada en Dataset"


    ''' <summary>
    ''' Calculates a price from values the client entered for an existing expediente and work,
    ''' without saving anything. If the work check fails, the result holds only the messages table.
    ''' </summary>
    Public Function WebCeDatosTecnicosCalcularPrecio(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iTipoCalculo As Byte, ByVal dTableSuperficiesIntroducidas As DataTable, ByVal bPresentaProyectoParcialInstalacionesVisado As Boolean, ByVal bPresentaMejorasEnvolvente As Boolean, ByVal bPresentaAcondicionamientosOElementos As Boolean, ByVal dEdificabilidad As Double, ByVal dSuperficieBruta As Double, ByVal iTipoUsoCaracteristico As Byte, ByVal dVolumenDemolicion As Double, ByVal bIgnorarObservaciones As Boolean, ByVal idIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As DataSet
        Dim dtProcesado As New DataTable
        Dim odsPrecios As New DataSet
        Dim dsDatosCalculados As New DataSet
        Dim bExisteError As Boolean
        Dim oDocumento As New Documento
        Dim oExpediente As New Expediente

        Try
            Call CargarRecursosEnIdioma(idIdioma)

            dtProcesado = WebCeMensajesProcesadoGenerarTabla()

            Call oDocumento.WebCeComprobacionesSelectTrabajo(dtProcesado, bExisteError, True, idIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not bExisteError Then
                ' The helper receives dtProcesado and bExisteError as well, so its own parameter
                ' checks add messages to the same table. Its DataSet replaces the empty odsPrecios
                ' that was created up front.
                odsPrecios = WebCeDatosTecnicosObtenerCaracteristicasComprobarParametrosYCalcularPrecio(dtProcesado, bExisteError, iIdExpediente, iIdTrabajo, iTipoCalculo, dTableSuperficiesIntroducidas, bPresentaProyectoParcialInstalacionesVisado, bPresentaMejorasEnvolvente, bPresentaAcondicionamientosOElementos, dEdificabilidad, dSuperficieBruta, iTipoUsoCaracteristico, dVolumenDemolicion, idIdioma)
            End If

        Catch exLog As LogSavedException
            Call WebCeMensajesProcesadoError(dtProcesado, exLog.Message)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Call WebCeMensajesProcesadoError(dtProcesado, ex.Message)
        Finally
            oDocumento = Nothing
            oExpediente = Nothing
            ' The messages table is appended to whatever DataSet odsPrecios points to at this
            ' moment, which is either the calculated one or the empty initial one.
            odsPrecios.Tables.Add(dtProcesado.Copy)
        End Try

        Return odsPrecios
    End Function
#End Region

    ''' <summary>
    ''' Validates, calculates and then saves the price of a work, returning the technical data
    ''' reloaded from storage rather than the freshly calculated DataSet. Dwellings and PEM arrive
    ''' as strings and are checked by the statistical validation before anything converts them.
    ''' </summary>
    Public Function WebCeDatosTecnicosCalcularPrecioYGuardar(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iTipoCalculo As Byte, ByVal dTableSuperficiesIntroducidas As DataTable, ByVal bPresentaProyectoParcialInstalacionesVisado As Boolean, ByVal bPresentaMejorasEnvolvente As Boolean, ByVal bPresentaAcondicionamientosOElementos As Boolean, ByVal dEdificabilidad As Double, ByVal dSuperficieBruta As Double, ByVal iTipoUsoCaracteristico As Byte, ByVal dVolumenDemolicion As Double, ByVal iViviendas As String, ByVal iViviendasAfectadas As String, ByVal dPEM As String, ByVal bIgnorarObservaciones As Boolean, ByVal idIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As DataSet
        Dim dtProcesado As New DataTable
        Dim dsPrecios As New DataSet
        Dim dsDatosCalculados As New DataSet
        Dim bExisteError As Boolean
        Dim oDocumento As New Documento
        Dim oExpediente As New Expediente
        Dim iIdTituloDocumento As Integer

        Try
            Call CargarRecursosEnIdioma(idIdioma)

            dtProcesado = WebCeMensajesProcesadoGenerarTabla()

            Call oDocumento.WebCeComprobacionesSelectTrabajo(dtProcesado, bExisteError, True, idIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not bExisteError Then
                ' The document title id is needed both by the statistical checks and by the save
                ' call further down.
                iIdTituloDocumento = oDocumento.iDameIdTituloDocumento(iIdExpediente, iIdTrabajo)
                WebCeComprobacionesDatosEstadisticos(dtProcesado, bExisteError, idIdioma, iIdTituloDocumento, _
                                                      iViviendas, iViviendasAfectadas, _
                                                      dPEM, dTableSuperficiesIntroducidas)
            End If
            ' This is a separate test rather than an Else, so a flag raised by the statistical
            ' checks also stops the calculation.
            If Not bExisteError Then
                dsDatosCalculados = WebCeDatosTecnicosObtenerCaracteristicasComprobarParametrosYCalcularPrecio(dtProcesado, bExisteError, iIdExpediente, iIdTrabajo, iTipoCalculo, dTableSuperficiesIntroducidas, bPresentaProyectoParcialInstalacionesVisado, bPresentaMejorasEnvolvente, bPresentaAcondicionamientosOElementos, dEdificabilidad, dSuperficieBruta, iTipoUsoCaracteristico, dVolumenDemolicion, idIdioma)
                'ActualizarProceso
                If Not bExisteError Then
                    ' DataTableCollection.Item returns Nothing for a missing name, so the guard
                    ' covers both a missing Precios table and an empty one. When either applies,
                    ' nothing is saved and dsPrecios holds only the messages table.
                    If dsDatosCalculados.Tables.Item("Precios") IsNot Nothing AndAlso dsDatosCalculados.Tables.Item("Precios").Rows.Count > 0 Then
                        ' Only the first Precios row is saved. For example, Complejidad 1.2 and a
                        ' price column of 300 in row 0 are stored as 1.2 and 300. The surfaces are
                        ' prepared separately for the saved list and for their total. CDbl on dPEM
                        ' throws for text that is not a number, and the Catch below turns that
                        ' into a message.
                        WebCeActualizarDatosTecnicosPreciosTrabajo(iIdExpediente, iIdTrabajo, iIdTituloDocumento, iTipoCalculo, dtPreparaSuperficiesClienteParaCalcular(dTableSuperficiesIntroducidas), bPresentaProyectoParcialInstalacionesVisado, bPresentaMejorasEnvolvente, bPresentaAcondicionamientosOElementos, dEdificabilidad, dSuperficieBruta, iTipoUsoCaracteristico, dVolumenDemolicion, New Number(iViviendas), New Number(iViviendasAfectadas), _
                                                         New Number(CDbl(dPEM)), dSumaSuperficies(dtPreparaSuperficiesClienteParaCalcular(dTableSuperficiesIntroducidas)), _
                                                         CDbl(dsDatosCalculados.Tables.Item("Precios").Rows(0).Item("Complejidad")), _
                                                         CDbl(dsDatosCalculados.Tables.Item("Precios").Rows(0).Item(PRECIO)), sUsuario)
                        ' Reloading from storage after the save makes the caller see what was
                        ' actually written, in the same shape WebCeGetDatosTecnicosPrecios
                        ' returns.
                        dsPrecios.EnforceConstraints = False
                        WebCeDameDatosTecnicos(iIdExpediente, iIdTrabajo, idIdioma, iIdEntidadPropietario, dsPrecios)
                    End If
                End If
            End If
        Catch exLog As LogSavedException
            Call WebCeMensajesProcesadoError(dtProcesado, exLog.Message)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Call WebCeMensajesProcesadoError(dtProcesado, ex.Message)
        Finally
            oDocumento = Nothing
            oExpediente = Nothing
            dsPrecios.Tables.Add(dtProcesado.Copy)
        End Try

        Return dsPrecios
    End Function

#Region "Parametros desglosados"

    ''' <summary>
    ''' Calculates a price from loose parameters when no stored expediente exists, so every
    ''' classification value is checked before DatosTecnicosCalcularPrecio runs. Nothing is read
    ''' from or written to an expediente here.
    ''' </summary>
    Public Function WebCeDatosTecnicosCalcularPrecio(ByVal iIdTipoGrupoObra As Byte, ByVal iIdTipoAutorizacionMunicipal As Byte, ByVal iIdTipoFase As Byte, ByVal iIdTipoTrabajo As Integer, ByVal iTipoTramite As Byte, ByVal sdtFechaEntrada As String, ByVal bEsNuevoTrabajo As Boolean, ByVal bESCorreccionBasica As Boolean, ByVal bEsModificacionSustancial As Boolean, ByVal bEsRequeridoAdministracion As Boolean, ByVal iTipoCalculo As Byte, ByVal dTableSuperficiesIntroducidas As DataTable, ByVal bPresentaProyectoParcialInstalacionesVisado As Boolean, ByVal bPresentaMejorasEnvolvente As Boolean, ByVal bPresentaAcondicionamientosOElementos As Boolean, ByVal dEdificabilidad As Double, ByVal dSuperficieBruta As Double, ByVal iTipoUsoCaracteristico As Byte, ByVal dVolumenDemolicion As Double, ByVal bIgnorarObservaciones As Boolean, ByVal idIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As DataSet
        Dim dtProcesado As New DataTable
        Dim odsPrecios As New DataSet
        Dim dsDatosCalculados As New DataSet
        Dim bExisteError As Boolean
        Dim oDocumento As New Documento
        Dim oExpediente As New Expediente

        Try
            ' A language value of 0 has no resources, so it is replaced by 2 before
            ' CargarRecursosEnIdioma runs.
            If idIdioma = 0 Then idIdioma = 2 'Defecto español para que no de error por no encontrar los recursos
            Call CargarRecursosEnIdioma(idIdioma)

            dtProcesado = WebCeMensajesProcesadoGenerarTabla()
            ' The validations below run one after another without stopping early, so messages from
            ' several failed checks pile up in dtProcesado. bExisteError stays set once any check
            ' raises it.
            Call WebCeComprobacionesValoresGuiaMetodoCalculo(dtProcesado, bExisteError, idIdioma, iIdTipoGrupoObra, iIdTipoAutorizacionMunicipal, iIdTipoFase, iIdTipoTrabajo, iTipoTramite, iTipoCalculo)

            ' Surfaces are checked only for calculation type 1 on a new work or a substantial
            ' modification. Example: type 2 on a new work skips this check but still runs the
            ' parameter check below. The envelope and fittings flags are used only by this check
            ' and are not passed to the calculation.
            If iTipoCalculo = 1 And (bEsNuevoTrabajo Or bEsModificacionSustancial) Then _
                Call WebCeComprobacionesSuperficies(dtProcesado, bExisteError, idIdioma, iIdTipoTrabajo, dTableSuperficiesIntroducidas, sdtFechaEntrada, iIdTipoGrupoObra, bPresentaMejorasEnvolvente, bPresentaAcondicionamientosOElementos)

            ' Demolition volume, gross area, buildability and characteristic use are checked only
            ' for a new work.
            If bEsNuevoTrabajo Then Call WebCeComprobacionesParametros(dtProcesado, bExisteError, idIdioma, iTipoCalculo, dVolumenDemolicion, dSuperficieBruta, dEdificabilidad, iTipoUsoCaracteristico)

            If Not bExisteError Then
                ' The basic-correction and administration-request flags reach only the
                ' calculation, since none of the checks above take them.
                odsPrecios = DatosTecnicosCalcularPrecio(iIdTipoGrupoObra, iIdTipoAutorizacionMunicipal, iIdTipoFase, iIdTipoTrabajo, iTipoTramite, sdtFechaEntrada, bEsNuevoTrabajo, bESCorreccionBasica, bEsModificacionSustancial, bEsRequeridoAdministracion, iTipoCalculo, dTableSuperficiesIntroducidas, bPresentaProyectoParcialInstalacionesVisado, dEdificabilidad, dSuperficieBruta, iTipoUsoCaracteristico, dVolumenDemolicion, idIdioma)
            End If

        Catch exLog As LogSavedException
            Call WebCeMensajesProcesadoError(dtProcesado, exLog.Message)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Call WebCeMensajesProcesadoError(dtProcesado, ex.Message)
        Finally
            oDocumento = Nothing
            oExpediente = Nothing
            ' As in the other entry points, the messages table is appended whether the calculation
            ' ran, was skipped or failed.
            odsPrecios.Tables.Add(dtProcesado.Copy)
        End Try

        Return odsPrecios
    End Function
#End Region

End Class
