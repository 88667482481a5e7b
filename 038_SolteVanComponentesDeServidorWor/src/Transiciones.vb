#Region "Imports"

Imports Generic.Log.Server
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.Constantes
#End Region

#Region "Namespaces"

''' <summary>
''' Clase para centralizar las funciones de transiciones
''' </summary>
''' <remarks></remarks>
Public Class Transiciones


#Region "Transiciones a Preentrega"
    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde PREENTREGA a PENDIENTE DE REVISAR.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Preentrega_PendienteDeRevisar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try


            ' The move is allowed once PendienteRevisarEntrega has been recorded.
            ' PendienteDeRevisar_Preentrega returns the opposite answer for the same document.
            Return Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteRevisarEntrega)

        Catch exLog As LogSavedException
            ' An exception that has already been logged arrives as LogSavedException and is
            ' passed on unchanged, so it is written to the log only once.
            Throw exLog
        Catch ex As Exception
            ' Any other exception is logged here and replaced by a new LogSavedException.
            ' Callers therefore see that type, not the original one.
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function


    ''' <summary>
    ''' Funcion que devuelve un resultado si el documento tiene entrega completa
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Preentrega_Entregado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try

            'No se comprueba estado, ya que solo se llama a esta función desde pendiente de revisar

            Return Utilidad.ComprobarEnvioCompletoDocumento(iIdObjetoWorkflow)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Función que indica si un registro tiene permiso para moverse de PendienteDeRevisar a Preentrega.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteDeRevisar_Preentrega(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try
            Dim bSalir As Boolean = False

            ' This is the exact inverse of Preentrega_PendienteDeRevisar. For a given
            ' document, at most one of the two returns True, so the document cannot be sent
            ' both ways at once.
            bSalir = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteRevisarEntrega)

            'Si el documento está en estado 'Pendiente de Revisar Entrega' no se podrá mover a 'Preentrega'

            If bSalir = True Then

                bSalir = False

            Else

                bSalir = True

            End If

            Return bSalir

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Devuelve true si el documento está completamente recibido
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PendienteDeRevisar_Entregado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' A document that is completely received may move to Entregado. No state is
            ' checked.
            Return Utilidad.ComprobarEnvioCompletoDocumento(iIdObjetoWorkflow)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

#End Region

#Region "Transiciones a Registrado"

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde ENTREGADO a INCORPORADO A GESTION.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del tramite actual.</param>
    ''' <returns>Boleano.</returns>
    ''' <remarks></remarks>
    Public Function Entregado_IncorporadoAGestion(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean

        Try
            'Se comprueba que el documento (iIdObjetoWorkflow) tenga Tratamiento Físico (No Electrónico).
            '--> CheckTratamientoFisico = 0 ------> Solo tiene Tratamiento Electrónico = La prioridad de envío es Nula. NO se debe presentar.
            '--> CheckTratamientoFisico = 1 ------> Solo tiene Tratamiento Físico = La prioridad de envío es Obligatoria.
            '--> CheckTratamientoFisico = 2 ------> Tiene Tratamiento Físico y Electrónico = La prioridad de envío puede ser Nula, Baja o Alta.

            'En este caso el tratamiento físico puede estar definido a NULA o a un valor distinto de nula.
            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' Both branches return True, so the physical-handling value does not change the
            ' result. The move is stopped only if the lookup throws.
            If sqlTrans = False Then

                'Si llegó a este punto significa que no tiene Tratamiento Físico (Checkeado a Nulo).
                'Es un Documento Electrónico y por tanto se puede mover de forma automática.
                Return True

            Else

                'Si llegó a este punto significa que puede tener Tratamiento Físico.

                Return True

            End If


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde INCORPORADO A GESTION a REGISTRADO.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del tramite actual.</param>
    ''' <returns>Boleano.</returns>
    ''' <remarks></remarks>
    Public Function IncorporadoAGetion_Registrado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean

        Try
            'Se comprueba que el documento (iIdObjetoWorkflow) tenga Tratamiento Físico (No Electrónico).
            '--> CheckTratamientoFisico = 0 ------> Solo tiene Tratamiento Electrónico = La prioridad de envío es Nula. NO se debe presentar.
            '--> CheckTratamientoFisico = 1 ------> Solo tiene Tratamiento Físico = La prioridad de envío es Obligatoria.
            '--> CheckTratamientoFisico = 2 ------> Tiene Tratamiento Físico y Electrónico = La prioridad de envío puede ser Nula, Baja o Alta.

            'En este caso el tratamiento físico puede estar definido a NULA o a un valor distinto de nula.
            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' Both branches set True, so the document always moves to Registrado unless the
            ' physical-handling lookup throws.
            If sqlTrans = False Then

                'Si llegó a este punto significa que no tiene Tratamiento Físico (Checkeado a Nulo).
                'Es un Documento Electrónico y por tanto se puede mover de forma automática.
                sqlTrans = True

            Else

                'Si llegó a este punto significa que puede tener Tratamiento Físico.

                sqlTrans = True

            End If

            Return sqlTrans

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde REGISTRADO a PENDIENTE PONER EN TRAMITE.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Registrado_PendientePonerEnTramite(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally. A registered document may always move to
            ' Pendiente poner en tramite.
            Return True

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

#End Region

#Region "Transiciones a Tramitado"

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a PENDIENTE_APROBACION_TECNICA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function EnTramite_PendienteAprobadoTecnico(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally. No state or payment is checked.
            Return True

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Función que indica si un registro tiene permiso para moverse desde REGISTRADO a EN TRAMITE.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Registrado_EnTramite(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean

        Dim fecha As Date
        Dim fechaActual As Date
        Dim dscDocumento As DataSet
        Try

            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)
            ' Both branches set True. Only a failure in the physical-handling lookup prevents
            ' the move to En tramite.
            If sqlTrans = False Then

                sqlTrans = True

            Else

                sqlTrans = True
            End If


            Return sqlTrans

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde CERTIFICACIONES OFICIALES REALIZADAS a PREPARADO PARA RETIRAR.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function CertificacionesOficialesRealizadas_PreparadoParaRetirar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean
        Dim bTransicion As Boolean
        Dim objConceptos As ConceptosEconomicos
        Dim objDocumento As Documento

        Try

            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' Documents with deferred charging, and documents with no generated concepts, move
            ' without a payment check. AndAlso stops after the deferred-charge query, so the
            ' concept query runs only when charging is not deferred.
            objDocumento = New Documento()
            objConceptos = New ConceptosEconomicos()

            'Si el documento no tiene cobro aplazado y tiene conceptos generados, se comprueba que estén satisfechos.
            If Not objDocumento.bDocumentoComprobarCobroAplazado(iIdObjetoWorkflow) AndAlso objConceptos.bHayConceptosGeneradosEnDocumento(iIdObjetoWorkflow) Then

                ' Generated concepts that are not yet satisfied block the move. The only
                ' exception is title 95.
                If Not objConceptos.bCantidadesEconomicasSatisfechasDocumento(iIdObjetoWorkflow) Then

                    bTransicion = False

                    ' Title 95 may leave with amounts outstanding. Its title is looked up only
                    ' when charging is not deferred, concepts exist and they are not
                    ' satisfied.
                    If objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow) = 95 Then
                        bTransicion = True
                    End If

                Else

                    bTransicion = True

                End If

            Else

                ' Worked cases: deferred charging gives True. No generated concepts gives
                ' True. Unpaid concepts give True for title 95 and False for any other title.
                ' Satisfied concepts give True.
                bTransicion = True

            End If

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            objConceptos = Nothing
            objDocumento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde CERTIFICACIONES OFICIALES REALIZADAS (COPIA COLEGIAL) a ALMACENADO.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function CertificacionesOficialesRealizadasCopiaColegial_Almacenado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean
        Dim bTransicion As Boolean
        Dim objConceptos As ConceptosEconomicos
        Dim objDocumento As Documento

        Try

            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' bTransicion starts as False and is only ever set to False here, so this rule
            ' returns False for every document. The physical-handling lookup still runs, and a
            ' failure in it still throws.
            If sqlTrans = True Then

                bTransicion = False

            End If

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            objConceptos = Nothing
            objDocumento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a PENDIENTE APROBACION TECNICA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteTramite_PendienteAprobacionTecnica(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally. No state or payment is checked.
            Return True

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a NO APROBADO TECNICO.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteAprobacionTecnica_NoAprobadoTecnico(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' The move is allowed once NoAprobadoTecnico has been recorded. The rejection
            ' state must exist before the workflow follows it.
            Return Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.NoAprobadoTecnico)

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a APROBADO TECNICO.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteAprobacionTecnica_AprobadoTecnico(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            Dim bTransicion As Boolean

            ' If an automatic Visa transition is configured for the document, the move is
            ' allowed without querying states. Only when it is not configured must
            ' AprobadoTecnico have been recorded.
            bTransicion = Utilidad.ComprobarSiTransicionAutomatica(dbTrans, iIdObjetoWorkflow, Constantes.ETransicionesAutomaticas.Visa)

            If bTransicion = False Then
                bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.AprobadoTecnico)
            End If

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a PENDIENTE MODIFICACION TECNICA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteAprobacionTecnica_PendienteModificacionTecnica(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' The move is allowed once PendienteModificacionTecnica has been recorded.
            Return Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteModificacionTecnica)

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para volver de PENDIENTE MODIFICACION TECNICA a PENDIENTE APROBACION TECNICA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteModificacionTecnica_PendienteAprobacionTecnica(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            Dim bTransicion As Boolean

            ' Complete delivery is enough on its own to return to technical approval. The
            ' state check runs only when delivery is incomplete. This call passes the
            ' transaction, unlike the delivery checks in Preentrega_Entregado and
            ' PendienteDeRevisar_Entregado.
            bTransicion = Utilidad.ComprobarEnvioCompletoDocumento(dbTrans, iIdObjetoWorkflow)

            If bTransicion = False Then
                bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoTecnico)
            End If

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para volver de NO APROBADO TECNICO a PENDIENTE APROBACION TECNICA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function NoAprobadoTecnico_PendienteAprobacionTecnica(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' The move is allowed once PendienteAprobacionTecnica has been recorded again
            ' after the rejection.
            Return Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoTecnico)

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde BAREMADO a ESPERANDO A TRAMITAR.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Baremado_EsperandoATramitar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim bTransicion As Boolean

        Try

            ' Baremado_EsperandoATramitar, DatosEconomicosIntroducidos_EsperandoATramitar,
            ' AprobadoTecnico_EsperandoATramitar, AprobadoAdministrativo_EsperandoATramitar
            ' and EsperandoATramitar_Tramitado all pass these same four states. Each list is
            ' its own literal, so editing one leaves the others unchanged.
            bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, New EstadosDocumento() {EstadosDocumento.Baremado, EstadosDocumento.AprobadoAdministrativo, EstadosDocumento.AprobadoTecnico, EstadosDocumento.DatosEconomicosIntroducidos})

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

        ' Execution reaches this return only when the Try completed. Any failure throws
        ' instead of returning False.
        Return bTransicion

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde DATOS ECONOMICOS INTRODUCIDOS a ESPERANDO A TRAMITAR.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function DatosEconomicosIntroducidos_EsperandoATramitar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim bTransicion As Boolean

        Try

            ' Same four-state list as Baremado_EsperandoATramitar. A document that passes here
            ' passes every rule that uses the list.
            bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, New EstadosDocumento() {EstadosDocumento.Baremado, EstadosDocumento.AprobadoAdministrativo, EstadosDocumento.AprobadoTecnico, EstadosDocumento.DatosEconomicosIntroducidos})

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

        Return bTransicion

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde APROBADO TECNICO a ESPERANDO A TRAMITAR.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function AprobadoTecnico_EsperandoATramitar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim bTransicion As Boolean

        Try

            ' Same four-state list as Baremado_EsperandoATramitar. The decision does not
            ' depend on which approval state the document came from.
            bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, New EstadosDocumento() {EstadosDocumento.Baremado, EstadosDocumento.AprobadoAdministrativo, EstadosDocumento.AprobadoTecnico, EstadosDocumento.DatosEconomicosIntroducidos})

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

        Return bTransicion

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a PENDIENTE APROBACION ADMINISTRATIVA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteTramite_PendienteAprobacionAdministrativa(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally. No state or payment is checked.
            Return True

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a APROBADO ADMINISTRATIVO.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteAprobacionAdministrativa_AprobadoAdministrativo(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' The move is allowed once AprobadoAdministrativo has been recorded. There is no
            ' automatic alternative, unlike technical approval.
            Return Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.AprobadoAdministrativo)

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a NO APROBADO ADMINISTRATIVO.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function AprobacionAdministrativa_NoAprobadoAdministrativo(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' The move is allowed once NoAprobadoAdministrativo has been recorded.
            Return Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.NoAprobadoAdministrativo)

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a PENDIENTE MODIFICACION ADMINISTRATIVA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function AprobacionAdministrativa_PendienteModificacionAdministrativa(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This rule never grants the move to Pendiente modificacion administrativa.
            Return False

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para volver de PENDIENTE MODIFICACION ADMINISTRATIVA a APROBACION ADMINISTRATIVA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteModificacionAdministrativa_AprobacionAdministrativa(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This rule never grants the return to Aprobacion administrativa.
            Return False

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para volver de NO APROBADO ADMINISTRATIVO a APROBACION ADMINISTRATIVA.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function NoAprobadoAdministrativo_AprobacionAdministrativa(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This rule never grants the return from No aprobado administrativo.
            Return False

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde APROBADO ADMINISTRATIVO a ESPERANDO A TRAMITAR.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function AprobadoAdministrativo_EsperandoATramitar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim bTransicion As Boolean

        Try

            ' Same four-state list as Baremado_EsperandoATramitar. Administrative approval
            ' gets no separate rule here.
            bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, New EstadosDocumento() {EstadosDocumento.Baremado, EstadosDocumento.AprobadoAdministrativo, EstadosDocumento.AprobadoTecnico, EstadosDocumento.DatosEconomicosIntroducidos})

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

        Return bTransicion

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a PENDIENTE BAREMACION.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteTramite_PendienteBaremacion(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally. No state or payment is checked.
            Return True

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a BAREMADO.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteBaremacion_Baremado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim bTransicion As Boolean

        Try

            ' bTransicion starts as False, so this block always runs. The automatic Barema
            ' check comes first, and the Baremado state is queried only when it fails.
            If bTransicion = False Then

                bTransicion = Utilidad.ComprobarSiTransicionAutomatica(dbTrans, iIdObjetoWorkflow, Constantes.ETransicionesAutomaticas.Barema)

                If bTransicion = False Then
                    bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Baremado)
                End If

            End If

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a PENDIENTE DATOS TECNICOS.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteTramite_PendienteDatosTecnicos(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally. No state or payment is checked.
            Return True

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a DATOS ECONOMICOS INTRODUCIDOS.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteDatosEconomicos_DatosEconomicosIntroducidos(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim bTransicion As Boolean

        Try

            ' bTransicion starts as False, so this block always runs. The automatic Devenga
            ' check comes first, and the DatosEconomicosIntroducidos state is queried only
            ' when it fails.
            If bTransicion = False Then

                bTransicion = Utilidad.ComprobarSiTransicionAutomatica(dbTrans, iIdObjetoWorkflow, Constantes.ETransicionesAutomaticas.Devenga)

                If bTransicion = False Then
                    bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.DatosEconomicosIntroducidos)
                End If

            End If

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde ESPERANDO A TRAMITAR a TRAMITADO.
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function EsperandoATramitar_Tramitado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim bTransicion As Boolean

        Try

            ' If Tramitado has already been recorded, bTransicion keeps its default False.
            ' That stops this move from being granted a second time. Otherwise the same
            ' four-state check runs as in the other transitions into Esperando a tramitar.
            If Not Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Tramitado) Then

                bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, New EstadosDocumento() {EstadosDocumento.Baremado, EstadosDocumento.AprobadoAdministrativo, EstadosDocumento.AprobadoTecnico, EstadosDocumento.DatosEconomicosIntroducidos})

            End If

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Certificaciones Oficiales Que Ya Estan Realizadas (Que Deben Tener Salida Y Domicilio)".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Tramitado_CertificacionesOficialesRealizadas(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean
        Dim bImprimirCopiaColegial As Boolean
        Dim iTipoDocumento As Integer
        Dim objDocumento As Documento

        Try

            '## 1) COMPROBAR TRATAMIENTO FÍSICO: Se comprueba que el documento (iIdObjetoWorkflow) tenga Tratamiento Físico (No Electrónico)

            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' With physical handling, only title 44 documents whose Id_Aplicacion_Origen
            ' equals TiposAplicacionesOrigen.Interesado may move. Any other title, or title 44
            ' from another origin, leaves bImprimirCopiaColegial False.
            If sqlTrans = True Then

                '## Si llegó a este punto significa que tiene Tratamiento Físico (No Electrónico).

                '## 2) COMPROBAR AFINIDAD AGE: Se comprueba si el documento (iIdObjetoWorkflow) es de afinidad con AGE (Las Auto-imprime).
                bImprimirCopiaColegial = False

                objDocumento = New Documento()

                iTipoDocumento = objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)

                If iTipoDocumento = 44 Then '--> Si se trata de un documento tipo Ficha Oficial.

                    'Se Comprueba si ha sido CREADO Telemáticamente por un INTERESADO necesitará pasar por el estado 
                    'de "Pendiente de imprimir copia colegial" ya que el Certificado Necesitará ser enviado a imprimir la copia colegial.
                    If (objDocumento.DameValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "Id_Aplicacion_Origen") = TiposAplicacionesOrigen.Interesado) Then

                        ' Only this combination lets a document with physical handling move.
                        ' Every other physical document returns False.
                        bImprimirCopiaColegial = True

                    End If

                End If

            Else

                'Si no se tiene que firmar Electrónicamente.
                If CDbl(System.Configuration.ConfigurationSettings.AppSettings.Get("ArrancarHiloFirmaTortafen")) = 1 Then

                    '####################################################
                    'COMPROBAR QUE LA CERTIFICACION HA SIDO FIRMADA 
                    'ELECTRONICAMENTE Y GENERADO TODO LO NECESARIO PARA
                    'PODER QUITARLA DEL ESTADO --> PENDIENTE DE FIRMAR --> BUCLE
                    '####################################################

                    If Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteFirmarElectronica) = True Then

                        ' When ArrancarHiloFirmaTortafen is 1, the move waits until
                        ' PendienteFirmarElectronica has been recorded. Until then this rule
                        ' returns False. The setting is converted with CDbl on every call, so
                        ' a non-numeric value throws here and surfaces as LogSavedException.
                        bImprimirCopiaColegial = True

                    Else

                        bImprimirCopiaColegial = False

                    End If

                Else

                    ' When the setting is any number other than 1, electronic documents move
                    ' without any check on the signing state.
                    bImprimirCopiaColegial = True

                End If

            End If


            Return bImprimirCopiaColegial

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            ' This only drops the local reference. Exceptions raised in the Try have already
            ' been rethrown by then.
            objDocumento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Certificaciones Oficiales Que Ya Estan Realizadas (Que Deben Tener Salida Y Domicilio)".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Tramitado_CertificacionesOficialesRealizadasCopiaColegial(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean
        Dim bImprimirCopiaColegial As Boolean
        Dim iTipoDocumento As Integer
        Dim objDocumento As Documento

        Try

            '## 1) COMPROBAR TRATAMIENTO FÍSICO: Se comprueba que el documento (iIdObjetoWorkflow) tenga Tratamiento Físico (No Electrónico)

            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' Every branch below gives the same decision as
            ' Tramitado_CertificacionesOficialesRealizadas, including the
            ' ArrancarHiloFirmaTortafen setting and the PendienteFirmarElectronica check.
            If sqlTrans = True Then

                '## Si llegó a este punto significa que tiene Tratamiento Físico (No Electrónico).

                '## 2) COMPROBAR AFINIDAD AGE: Se comprueba si el documento (iIdObjetoWorkflow) es de afinidad con AGE (Las Auto-imprime).
                bImprimirCopiaColegial = False

                objDocumento = New Documento()

                iTipoDocumento = objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)

                If iTipoDocumento = 44 Then '--> Si se trata de un documento tipo Ficha Oficial.

                    'Se Comprueba si ha sido CREADO Telemáticamente por un INTERESADO necesitará pasar por el estado 
                    'de "Pendiente de imprimir copia colegial" ya que el Certificado Necesitará ser enviado a imprimir la copia colegial.
                    If (objDocumento.DameValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "Id_Aplicacion_Origen") = TiposAplicacionesOrigen.Interesado) Then

                        ' A title 44 document from any other origin leaves
                        ' bImprimirCopiaColegial False, so it is refused.
                        bImprimirCopiaColegial = True

                    End If

                End If

            Else

                'Si no se tiene que firmar Electrónicamente.
                If CDbl(System.Configuration.ConfigurationSettings.AppSettings.Get("ArrancarHiloFirmaTortafen")) = 1 Then

                    '####################################################
                    'COMPROBAR QUE LA CERTIFICACION HA SIDO FIRMADA 
                    'ELECTRONICAMENTE Y GENERADO TODO LO NECESARIO PARA
                    'PODER QUITARLA DEL ESTADO --> PENDIENTE DE FIRMAR --> BUCLE
                    '####################################################

                    If Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteFirmarElectronica) = True Then

                        bImprimirCopiaColegial = True

                    Else

                        bImprimirCopiaColegial = False

                    End If

                Else

                    bImprimirCopiaColegial = True

                End If

            End If


            Return bImprimirCopiaColegial

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            objDocumento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Pendiente de sellar".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Tramitado_PendienteDeSellar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean
        Dim bImprimirCopiaColegial As Boolean
        Dim iTipoDocumento As Integer
        Dim objDocumento As Documento

        Try

            '## 1) COMPROBAR TRATAMIENTO FÍSICO: Se comprueba que el documento (iIdObjetoWorkflow) tenga Tratamiento Físico (No Electrónico)

            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' Documents with only electronic handling always go to Pendiente de sellar.
            ' Documents with physical handling go there too, except two cases that return
            ' False: title 124, and title 44 created from the Interesado origin application.
            ' Example: a physical title 44 document from Interesado gets False here and True
            ' in Tramitado_CertificacionesOficialesRealizadas, so that document goes to
            ' certifications instead of sealing.
            If sqlTrans = False Then
                '- Si llegó a este punto significa que NO tiene Tratamiento Físico (No Electrónico).
                Return True

            Else

                '## 2) COMPROBAR AFINIDAD AGE: Se comprueba si el documento (iIdObjetoWorkflow) es de afinidad con AGE (Las Auto-imprime).
                bImprimirCopiaColegial = False

                objDocumento = New Documento()

                iTipoDocumento = objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)

                If iTipoDocumento = 44 Then '--> Si se trata de un documento tipo Ficha Oficial.

                    'Si ha sido CREADO Telemáticamente por un INTERESADO necesitará pasar por el estado de "Pendiente de imprimir copia colegial" 
                    'ya que el Certificado Necesitará ser enviado a imprimir la copia colegial.
                    If (objDocumento.DameValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "Id_Aplicacion_Origen") = TiposAplicacionesOrigen.Interesado) Then

                        'El documento (iIdObjetoWorkflow) no es de afinidad con AGE (No auto-imprime)
                        Return False

                    End If

                End If

                ' A physical title 124 document is refused here.
                ' Tramitado_CertificacionesOficialesRealizadas also refuses it, because on the
                ' physical branch that rule admits only title 44 from Interesado. Neither rule
                ' lets this document move out of Tramitado.
                If iTipoDocumento = 124 Then

                    'El documento (iIdObjetoWorkflow) no es de afinidad con AGE (No auto-imprime)
                    Return False

                End If

                Return True

            End If

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            objDocumento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Pendiente de sellar copia colegial".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Tramitado_PendienteDeSellarCopiaColegial(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean
        Dim bImprimirCopiaColegial As Boolean
        Dim iTipoDocumento As Integer
        Dim objDocumento As Documento

        Try

            '## 1) COMPROBAR TRATAMIENTO FÍSICO: Se comprueba que el documento (iIdObjetoWorkflow) tenga Tratamiento Físico (No Electrónico)

            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' This is the same rule as Tramitado_PendienteDeSellar, with the same title 124
            ' and title 44 / Interesado exclusions. For any document, both methods give the
            ' same answer.
            If sqlTrans = False Then
                '- Si llegó a este punto significa que NO tiene Tratamiento Físico (No Electrónico).
                Return True

            Else

                '## 2) COMPROBAR AFINIDAD AGE: Se comprueba si el documento (iIdObjetoWorkflow) es de afinidad con AGE (Las Auto-imprime).
                bImprimirCopiaColegial = False

                objDocumento = New Documento()

                iTipoDocumento = objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)

                If iTipoDocumento = 44 Then '--> Si se trata de un documento tipo Ficha Oficial.

                    'Si ha sido CREADO Telemáticamente por un INTERESADO necesitará pasar por el estado de "Pendiente de imprimir copia colegial" 
                    'ya que el Certificado Necesitará ser enviado a imprimir la copia colegial.
                    If (objDocumento.DameValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "Id_Aplicacion_Origen") = TiposAplicacionesOrigen.Interesado) Then

                        'El documento (iIdObjetoWorkflow) no es de afinidad con AGE (No auto-imprime)
                        Return False

                    End If

                End If

                If iTipoDocumento = 124 Then

                    'El documento (iIdObjetoWorkflow) no es de afinidad con AGE (No auto-imprime)
                    Return False

                End If

                Return True

            End If

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally

            objDocumento = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Certificaciones Oficiales Que Ya Estan Realizadas (Que Deben Tener Salida Y Domicilio)".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteDeSellar_CertificacionesOficialesRealizadas(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            Dim bTransicion As Boolean

            ' An automatic Sella transition allows the move at once. This overload receives no
            ' transaction, unlike the state check that follows.
            If Utilidad.ComprobarSiTransicionAutomatica(iIdObjetoWorkflow, Constantes.ETransicionesAutomaticas.Sella) Then

                Return True

            End If

            ' Without automatic sealing, the move waits until PendienteFirmarElectronica has
            ' been recorded.
            bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteFirmarElectronica)

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Certificaciones Oficiales Que Ya Estan Realizadas (Que Deben Tener Salida Y Domicilio)".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PendienteDeSellarCopiaColegial_CertificacionesOficialesRealizadasCopiaColegial(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            Dim bTransicion As Boolean

            ' An automatic Sella transition allows the move at once, as in
            ' PendienteDeSellar_CertificacionesOficialesRealizadas.
            If Utilidad.ComprobarSiTransicionAutomatica(iIdObjetoWorkflow, Constantes.ETransicionesAutomaticas.Sella) Then

                Return True

            End If

            ' The copy path checks PendienteFirmarElectronica2, not
            ' PendienteFirmarElectronica. Signing the main document does not release the copy,
            ' and signing the copy does not release the main document.
            bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteFirmarElectronica2)

            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

#End Region

#Region "Transiciones a Preparado para retirar"

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde "Preparado para retirar" a "Esperando a almacenar".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PreparadoParaRetirar_EsperandoAAlmacenar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally. Storage does not depend on handling or payment
            ' at this step.
            Return True

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde "Preparado para retirar" a "Esperando a retirar".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function PreparadoParaRetirar_EsperandoARetirar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally. Pick-up readiness is not checked again here.
            Return True

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse desde "Esperando a retirar" a "Retirado".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function EsperandoARetirar_Retirado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean
        Dim iTipoDocumento As Integer

        Dim objDocumento As New Documento()

        Try
            ' There are three separate ways to allow the move: the EsperandoARetirar state,
            ' title 95, or title 44 created from Interesado. The later checks only turn the
            ' result to True and never back to False.
            sqlTrans = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, New EstadosDocumento() {EstadosDocumento.EsperandoARetirar})

            '***************************************************************
            'SE HA INTEGRADO EN EL CODIGO LA TRANSICION POR RETIRADO AUTOMATICO
            'ESTO QUIERE DECIR QUE UN DOC. DE CESION DE DERECHOS POR EJ. SE PUEDE
            'TRANSICIONAR AUTOMATICAMENTE AL SIGUIENTE ESTADO

            If objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow) = 95 Then
                ' Title 95 may move to Retirado even when EsperandoARetirar has not been
                ' recorded.
                sqlTrans = True
            End If

            iTipoDocumento = objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)

            'Cuando sea una Ficha Oficial
            If iTipoDocumento = 44 Then

                'Si ha sido CREADO Telemáticamente por un INTERESADO se permite la transición.
                If (objDocumento.DameValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "Id_Aplicacion_Origen") = TiposAplicacionesOrigen.Interesado) Then

                    ' A title 44 document from Interesado is also allowed whatever states it
                    ' has reached.
                    sqlTrans = True

                End If

            End If

            Return sqlTrans

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            objDocumento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' This is allowed only while EsperandoARetirar has been reached and
    ''' RetiradoNoPendienteDePago has not. Once that state is recorded, the rule returns False.
    ''' Example: EsperandoARetirar only gives True. Both states give False. Neither state gives
    ''' False, and the second query is not made.
    ''' </summary>
    Public Function EsperandoARetirar_RetiradoNoPagado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try
            Dim bTransicion As Boolean

            bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoARetirar)


            If bTransicion = True Then
                bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.RetiradoNoPendienteDePago)
                If bTransicion = False Then
                    ' Reaching RetiradoNoPendienteDePago closes this transition. The rule
                    ' cannot fire again for the same document.
                    Return True
                End If
            End If

            Return False

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    Public Function RetiradoNoPagado_Retirado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This rule never grants the move from Retirado no pagado to Retirado.
            Return False

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function


    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Almacenado".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function EsperandoAAlmacenar_Almacenado(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim sqlTrans As Boolean
        Dim bTransicion As Boolean
        Dim iTipoDocumento As Integer
        Dim objDocumento As New Documento()

        Try


            '## 1) COMPROBAR TRATAMIENTO FÍSICO: Se comprueba que el documento (iIdObjetoWorkflow) tenga Tratamiento Físico (No Electrónico)

            sqlTrans = Utilidad.ComprobarTratamientoFisicoDocumento(iIdObjetoWorkflow)

            ' Documents with only electronic handling are stored without checks. Documents
            ' with physical handling need the Almacenado state recorded.
            If sqlTrans = True Then

                '## Si llegó a este punto significa que tiene Tratamiento Físico (No Electrónico).

                bTransicion = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Almacenado)

                iTipoDocumento = objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)

                If iTipoDocumento = 44 Then '--> Si se trata de un documento tipo Ficha Oficial.

                    'Si ha sido CREADO Telemáticamente por un INTERESADO se permite la transición.
                    If (objDocumento.DameValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "Id_Aplicacion_Origen") = TiposAplicacionesOrigen.Interesado) Then

                        bTransicion = True

                    End If

                End If

            Else

                bTransicion = True

            End If


            Return bTransicion

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            objDocumento = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Recuperado del Almacen".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function EsperandoARecuperarAlmacen_RecuperadoAlmacen(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            Dim sqlTrans As Boolean

            'Para echar para atrás un documento hay que dejarlo volver a almacenar de nuevo
            sqlTrans = Utilidad.ComprobarEstados(dbTrans, iIdObjetoWorkflow, EstadosDocumento.RecuperadoAlmacen)

            Return sqlTrans

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Funcion que indica si un registro tiene permiso para moverse a "Esperando a recuperar del almacen".
    ''' </summary>
    ''' <param name="dbTrans">Transacción en uso.</param>
    ''' <param name="iIdObjetoWorkflow">Identificador del trámite actual.</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Function Almacenado_EsperandoARecuperarAlmacen(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try
            ' This rule never grants the move to Esperando a recuperar del almacen.
            Return False

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

    Public Function RecuperadoAlmacen_EsperandoAAlmacenar(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkflow As Integer) As Boolean

        Try

            ' This is granted unconditionally, which closes the loop from Recuperado del
            ' almacen back to Esperando a almacenar.
            Return True

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        End Try

    End Function

#End Region

End Class

#End Region
