' Records workflow state changes for a document by inserting and deleting state rows for one
' workflow object id through Utilidad.InsertarEstado and Utilidad.BorrarEstado, all on the
' transaction the caller passes in. Most methods insert one state and delete the states it
' replaces. The technical-review, Tramitado, PreparadoParaRetirar and Retirado transitions also
' read the document's title id and flags, then toggle the complete-submission mark, generate
' notices through Avisos.GestorAvisos, adjust the document structure or update economic records.
' No method commits or rolls back, so the caller owns dbTrans and decides whether all writes made
' by a chain of these calls are kept. Every method handles errors the same way: a
' LogSavedException passes through unchanged, and any other exception (apart from a
' BusinessException in Tramitado and PreparadoParaRetirar) is logged and replaced by a new
' LogSavedException.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
''' <summary>
''' Has no fields and keeps no state between calls, so any instance can run any sequence of
''' transitions; the only shared state is the database rows reached through dbTrans.
''' </summary>
Public Class AccionesEstados

    ''Estado Entregar
    Public Sub Preentrega(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' The new state is inserted before PendienteRevision is removed, and both steps run on
        ' dbTrans, so if either step fails the caller can roll back the pair together.
        Try
            'Graba Estado Preentrega
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Preentrega)
            'Borra Pendiente de Revisar
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteRevision)
        Catch excp As LogSavedException
            ' This exception has already been written to the log further down the stack, so it is
            ' rethrown as it is rather than logged a second time.
            Throw excp
        Catch ex As Exception
            ' The original exception and its details go only to the log file.
            LogServer.SaveErrorInLogFile(ex)
            ' Callers receive a bare LogSavedException with no inner exception, which tells them a
            ' failure was logged but not what it was.
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado RevisarPrecalificacion
    Public Sub PendienteDeRevisar(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Only inserts; the PendienteRevision written here is deleted again by Preentrega and by
        ' Entregado.
        Try
            'Graba Estado Pendiente de Revisar
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteRevision)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Entregado
    Public Sub Entregado(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Uses the same insert-then-delete pair as Preentrega, but records Entregado in place of
        ' Preentrega.
        Try
            'Graba Estado Entregado
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Entregado)
            'Borra Pendiente de Revisar
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteRevision)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Registrar
    Public Sub IncorporadoAGestion(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Only adds the state; no earlier state is cleared in this transition.
        Try
            'Graba Estado Incorporado a Gestion
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.IncorporadoAGestion)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Like IncorporadoAGestion, this adds Registrado without removing any other state.
    ''' </summary>
    Public Sub Registrado(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        Try
            'Graba Estado Registrado
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Registrado)

        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Tramitar
    Public Sub EnTramite(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Insert only; EnTramite stays until some other process deletes it, since no method here
        ' removes it.
        Try
            'Graba Estado EnTramite
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EnTramite)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Revisar Tecnicamente OPMC
    Public Function PendienteAprobadoAdministrativo(ByVal dbTrans As System.Data.IDbTransaction, _
                                        ByVal iIdObjetoWorkflow As Integer)
        Try
            ' Only inserts the pending administrative state; AprobadoAdministrativo and
            ' NoAprobadoAdministrativo both delete it.
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoAdministrativo)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

    ''Estado Revisar Tecnicamente
    Public Sub PendienteAprobadoTecnico(ByVal dbTrans As System.Data.IDbTransaction, _
                                        ByVal iIdObjetoWorkflow As Integer)
        ' Clears both outcomes that send a document back, PendienteModificacionTecnica and
        ' NoAprobadoTecnico, and then calls PonerEnvioCompleto, which reverses the
        ' QuitarEnvioCompleto done by PendienteModificacionTecnica.
        Try
            Dim bTemp As Boolean = Utilidad.ComprobarTratamientoFisicoDocumento(dbTrans, iIdObjetoWorkflow)
            'Grabar el estado
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoTecnico)
            ''Borrar el estado Pendiente Modificacion Tecnica
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteModificacionTecnica)
            ''Borrar el estado No Aprobado Tecnicamente
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.NoAprobadoTecnico)
            'Actualizar Envio Completo
            Utilidad.PonerEnvioCompleto(dbTrans, iIdObjetoWorkflow, New Object() {"WORKFLOW"})
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''Estado Revisar Tecnicamente
    Public Sub PendienteModificacionTecnica(ByVal dbTrans As System.Data.IDbTransaction, _
                                        ByVal iIdObjetoWorkflow As Integer)
        Dim bTemp As Boolean
        ' These objects are created before the Try so the Finally can release the references
        ' whichever path is taken.
        Dim GestorAviso As New Avisos.GestorAvisos
        Dim cDoc As New Documento
        Dim iTitulo As Integer
        Try
            ''Borrar el estado Pendiente Aprobado Tecnico
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoTecnico)
            'Si es Documento OPMC no borra el estado Datos Economicos Introducidos
            bTemp = Utilidad.ComprobarTratamientoFisicoDocumento(dbTrans, iIdObjetoWorkflow)
            ' Two worked cases. If bTemp is False and the document has no Devenga automatic
            ' transition, both DatosEconomicosIntroducidos and AprobadoAdministrativo are deleted.
            ' If bTemp is True, only AprobadoAdministrativo is deleted and the economic-data state
            ' is kept.
            If bTemp = False Then
                'Borramos el estado Datos Economicos Introducidos
                ' Sólo si el documento no devenga
                If Not Utilidad.ComprobarSiTransicionAutomatica(dbTrans, iIdObjetoWorkflow, ETransicionesAutomaticas.Devenga) Then
                    Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.DatosEconomicosIntroducidos)
                End If
                'Borramos el estado Aprobado Administrativo
                Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.AprobadoAdministrativo)
            Else
                'Borramos el estado Aprobado Administrativo
                Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.AprobadoAdministrativo)
            End If
            ' Borrar avisos de retención que pueda haber
            iTitulo = cDoc.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)
            ' GenerarAvisosRetencion receives dbTrans and the literal False. The title id read on
            ' the line above is kept in iTitulo for the file-removal check below.
            GestorAviso.GenerarAvisosRetencion(dbTrans, iIdObjetoWorkflow, "WORKFLOW", False)
            ' El Documento Dirección de Obra necesita revisión 
            If Not bTemp AndAlso Not iTitulo = 44 Then
                cDoc.EliminarDocumentosColegiadosArchivosDeCategoriaEnlazadosAEstructura(dbTrans, iIdObjetoWorkflow, "WORKFLOW")
            End If
            ' Undoes the PonerEnvioCompleto from PendienteAprobadoTecnico, so the document is no
            ' longer marked as a complete submission while it waits for changes.
            Utilidad.QuitarEnvioCompleto(dbTrans, iIdObjetoWorkflow, New Object() {"WORKFLOW"})
            ' The setting goes through CDbl, so a non-numeric ActivarTraza value throws and the
            ' transition ends as a logged LogSavedException. Only a value equal to 1 resets the
            ' En_Revision field to "0".
            If CDbl(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                cDoc.UpdateValorCampoEnDocumento(dbTrans, iIdObjetoWorkflow, "En_Revision", "0", "WORKFLOW")
            End If
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' These lines only drop the references; no disposal or cleanup call is made on the
            ' objects.
            GestorAviso = Nothing
            cDoc = Nothing
        End Try
    End Sub

    ''Estado Revisar Tecnicamente
    Public Sub NoAprobadoTecnico(ByVal dbTrans As System.Data.IDbTransaction, _
                                        ByVal iIdObjetoWorkflow As Integer)
        ' Mirror of PendienteAprobadoTecnico: this writes the rejection and clears the pending
        ' state, and a later PendienteAprobadoTecnico deletes NoAprobadoTecnico again.
        Try
            'Grabar el estado No Aprobado Tecnico
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.NoAprobadoTecnico)
            ''Borrar el estado PendienteAprobadoTecnico
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoTecnico)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Writes AprobadoTecnico and clears both pending technical states. It may then also add
    ''' Almacenado and mark an automatic visa, and each of these is decided by its own lookup.
    ''' </summary>
    Public Sub AprobadoTecnico(ByVal dbTrans As System.Data.IDbTransaction, _
                                ByVal iIdObjetoWorkflow As Integer)
        Dim bTemp As Boolean
        Dim cDoc As New Documento
        Try
            'Grabar Estado Aprobado Tecnico
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.AprobadoTecnico)
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoTecnico)
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteModificacionTecnica)
            ' bTemp is read after the state writes, so the Almacenado decision sees the same
            ' transaction in which AprobadoTecnico has just been inserted.
            bTemp = Utilidad.ComprobarTratamientoFisicoDocumento(dbTrans, iIdObjetoWorkflow)
            ' And does not short-circuit, so iDameIdTituloDocumento is queried even when
            ' ComprobarSiDocumentoVisa is True. Example: a non-visa document with title 96 and
            ' bTemp True gets Almacenado; the same document with title 95, or with bTemp False,
            ' does not.
            If Not Utilidad.ComprobarSiDocumentoVisa(iIdObjetoWorkflow) _
                And Not (cDoc.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow) = 95) And bTemp Then
                Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Almacenado)
            End If
            ' This overload of ComprobarSiTransicionAutomatica takes only the id and not dbTrans,
            ' unlike the Devenga check in PendienteModificacionTecnica. ComprobarSiDocumentoVisa
            ' above is also called without the transaction.
            If Utilidad.ComprobarSiTransicionAutomatica(iIdObjetoWorkflow, Constantes.ETransicionesAutomaticas.Visa) Then
                cDoc.MarcarDocumentoVisadoAutomatico(dbTrans, iIdObjetoWorkflow, "WORKFLOW")
            End If
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            cDoc = Nothing
        End Try
    End Sub

    ''Estado Datos Economicos
    Public Sub PendienteModificacionAdministrativa(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Moving to pending administrative modification drops any earlier administrative approval,
        ' so the document needs a new AprobadoAdministrativo afterwards.
        Try
            'Grabar Estado Pendiente Modificacion Administrativa
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteModificacionAdministrativa)
            ''Borrar el estado Aprobado administrativamente
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.AprobadoAdministrativo)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' The rejection removes both the approval and the pending administrative state.
    ''' </summary>
    Public Sub NoAprobadoAdministrativo(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        Try
            'Grabar Estado No Aprobado Administrativa
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.NoAprobadoAdministrativo)
            ''Borrar el estado Aprobado administrativamente
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.AprobadoAdministrativo)
            ' PendienteModificacionAdministrativa does not do this delete; it leaves the pending
            ' state in place.
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoAdministrativo)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Together with NoAprobadoAdministrativo, this keeps at most one administrative outcome on the
    ''' document.
    ''' </summary>
    Public Sub AprobadoAdministrativo(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        Try
            'Grabar Estado Aprobado Administrativa Y borramos Pendiente Aprobado Administrativo y No Aprobado Administrativamente
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.AprobadoAdministrativo)
            ' Clears both the pending and the rejected states. A document rejected by
            ' NoAprobadoAdministrativo and later approved here ends with only
            ' AprobadoAdministrativo of these three.
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteAprobadoAdministrativo)
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.NoAprobadoAdministrativo)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Baremar
    Public Sub PendienteBaremacion(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Insert only; Baremado is the transition that deletes PendienteBaremacion.
        Try
            'Grabar Estado Pendiente Baremacion
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteBaremacion)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado PendienteDatosEconomicos
    Public Sub Baremado(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Clears the PendienteBaremacion written by PendienteBaremacion, so at most one of the two
        ' remains after this call.
        Try
            'Grabar Estado Baremado
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Baremado)
            ''Borrar el estado Pendiente Baremar
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteBaremacion)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Datos Economicos
    Public Sub PendienteDatosEconomicos(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Insert only; DatosEconomicosIntroducidos later deletes this state.
        Try
            'Grabar Estado Pendiente DatosEconomicos
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteDatosEconomicos)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado DatosEconomicosIntroducidos
    Public Sub DatosEconomicosIntroducidos(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' PendienteModificacionTecnica may delete the DatosEconomicosIntroducidos written here,
        ' unless the document has the Devenga automatic transition.
        Try
            'Grabar Estado DatosEconomicosIntroducidos
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.DatosEconomicosIntroducidos)
            ''Borrar el estado PendienteDatosEconomicos
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteDatosEconomicos)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Tramitado
    Public Sub EsperandoATramitar(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Insert only; Tramitado deletes EsperandoATramitar.
        Try
            'Grabar Estado EsperandoATramitar
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoATramitar)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Public Sub Tramitado(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        Dim dSet As New DataSet
        Dim cDoc As New Documento
        Dim iIdTitulo As Integer
        Dim bCorporativoOcultoGenerarAvisoEconomico As Boolean
        Dim GestorAviso As Avisos.GestorAvisos
        Dim objConceptosEconomicosDocumento As ConceptosEconomicos
        Try
            ' The economic operations are generated before any state is written, and they are not
            ' given dbTrans; if this call throws, the method inserts no state row.
            objConceptosEconomicosDocumento = New ConceptosEconomicos
            objConceptosEconomicosDocumento.dSetGeneraOperacionesEconomicasDocumento(iIdObjetoWorkflow, "WORKFLOW")
            'Grabar Estado Tramitado
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Tramitado)
            ''Borrar el estado Esperando a Tramitar
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoATramitar)
            ' INICIO Avisos tramitados_no_cuadran
            bCorporativoOcultoGenerarAvisoEconomico = Utilidad.ComprobarSiGeneraAvisosEconomicos(dbTrans, iIdObjetoWorkflow)
            ' ComprobarSiGeneraAvisosEconomicos decides whether economic notices are generated at
            ' all. The notice call gets only the id and "WORKFLOW", not the transaction.
            If bCorporativoOcultoGenerarAvisoEconomico Then
                GestorAviso = New Avisos.GestorAvisos
                GestorAviso.GeneraAvisosEconomicosDocumento(iIdObjetoWorkflow, "WORKFLOW")
            End If
            ' FIN Avisos tramitados_no_cuadran
            iIdTitulo = cDoc.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)
            ' Comprobamos si el documento es un renuncia
            If (iIdTitulo = 103) Then
                ' The title checks are separate Ifs on one id, so at most one of 103, 140, 44 and
                ' 124 can match a given document. Each matching branch creates its own
                ' GestorAvisos.
                GestorAviso = New Avisos.GestorAvisos
                GestorAviso.GeneraAvisosRenunciaOtrosTecnicos(iIdObjetoWorkflow, "WORKFLOW", False)
            End If
            ' Comprobamos si el documento es un Cese del arquitecto por el encargante tecnico
            If (iIdTitulo = 140) Then
                GestorAviso = New Avisos.GestorAvisos
                GestorAviso.GeneraAvisosCeseArquitectoPorEncargante(iIdObjetoWorkflow, "WORKFLOW", False)
            End If


            If (iIdTitulo = 44) Then
                '' Si el documento es Dirección de Obra vemos si hay renuncias a la ejecución 
                GestorAviso = New Avisos.GestorAvisos
                GestorAviso.GenerarAvisosRenunciaArquitecto(iIdObjetoWorkflow, "WORKFLOW")
            End If
            ' Title 124 alone is not enough: these notices run only when
            ' ComprobarTratamientoFisicoLibroOrdenes returns False for this document.
            If iIdTitulo = 124 AndAlso Not Utilidad.ComprobarTratamientoFisicoLibroOrdenes(dbTrans, iIdObjetoWorkflow) Then
                ' Aqui determinamos si el documento tiene vinculo con visados en el libro de órdenes.
                GestorAviso = New Avisos.GestorAvisos
                GestorAviso.GenerarAvisosLibroOrdenes(iIdObjetoWorkflow, "WORKFLOW")

            End If
        Catch excp As BusinessException


        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            cDoc = Nothing
            objConceptosEconomicosDocumento = Nothing
            ' GestorAviso is still Nothing here when no branch created it; setting it to Nothing
            ' again has no effect.
            GestorAviso = Nothing
        End Try
    End Sub

    ''Estado PendienteDeSellar
    Public Sub PendienteDeSellar(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Insert only; CertificacionesOficialesRealizadas deletes PendienteDeSellar.
        Try
            'Grabar Estado Pendiente De Sellar
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteDeSellar)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado PendienteDeSellar
    Public Sub PendienteDeSellarCopiaColegial(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' This is the copy-colegial counterpart of PendienteDeSellar and is cleared by
        ' CertificacionesOficialesRealizadasCopiaColegial.
        Try
            'Grabar Estado Pendiente De Sellar Copia Colegial
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteDeSellarCopiaColegial)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Elimina Selllo y diligencia
    ''Estado Certificaciones Realizadas
    Public Sub CertificacionesOficialesRealizadas(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        Dim cCobrosPagos As GestionEconomica.CobrosPagos
        Dim cDoc As Documento
        Dim cResumenesEconomicos As GestionEconomica.ResumenesEconomicos
        ' Only the two state writes run here; the three objects declared above are never assigned,
        ' so the Finally just sets Nothing again.
        Try
            ''Grabar Estado Certificaciones Oficiales Realizadas
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.CertificacionesRealizadas)
            ''Borrar el estado PendienteDeSellar
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteDeSellar)

        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            cResumenesEconomicos = Nothing
            cCobrosPagos = Nothing
            cDoc = Nothing
        End Try
    End Sub

    ''Elimina Selllo y diligencia
    ''Estado Certificaciones Realizadas
    Public Sub CertificacionesOficialesRealizadasCopiaColegial(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Works on the copy-colegial pair of states only, so the plain PendienteDeSellar is left
        ' as it is.
        Try
            ''Grabar Estado Certificaciones Oficiales Realizadas Copia Colegial
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.CertificacionesRealizadasCopiaColegial)
            ''Borrar el estado PendienteDeSellarCopiaColegial
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PendienteDeSellarCopiaColegial)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Both branches insert PreparadoParaRetirar. ComprobarTratamientoFisicoDocumento decides what
    ''' is done around that insert, and the Libro Incidencias check after the If runs for both.
    ''' </summary>
    Public Sub PreparadoParaRetirar(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)

        Dim bTemp As Boolean
        Dim dsDocumento As New DataSet
        Dim iIdTitulo As Integer
        Dim bCorporativoOcultoGenerarCopias As Boolean
        Dim objConceptosEconomicosDocumento As ConceptosEconomicos
        Dim objDocumento As Documento
        Dim GestorAviso As Avisos.GestorAvisos
        Dim cEstructDoc As EstructuraDocumental
        Try
            ' One GestorAvisos serves the retirement notice in either branch; the Libro
            ' Incidencias block below replaces it with a new instance.
            GestorAviso = New Avisos.GestorAvisos
            objConceptosEconomicosDocumento = New ConceptosEconomicos
            objDocumento = New Documento
            'verificamos si el documento es un OPMC
            bTemp = Utilidad.ComprobarTratamientoFisicoDocumento(dbTrans, iIdObjetoWorkflow)
            ' With physical treatment, the method writes the state and sends the retirement notice
            ' only when both ComprobarSiGeneraAvisosEconomicos and ComprobarSiGeneraCopias return
            ' True. iIdTitulo is never assigned in this branch, so it stays 0.
            If bTemp Then ' Si es un OPMC
                'Grabar Estado Preparado para retirar
                Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PreparadoParaRetirar)
                If Utilidad.ComprobarSiGeneraAvisosEconomicos(dbTrans, iIdObjetoWorkflow) Then 'Cuadre renuncias opmc
                    bCorporativoOcultoGenerarCopias = Utilidad.ComprobarSiGeneraCopias(dbTrans, iIdObjetoWorkflow)
                    If bCorporativoOcultoGenerarCopias Then
                        GestorAviso.GeneraAvisosRetirarDocumento(iIdObjetoWorkflow, "WORKFLOW")
                    End If
                End If
            Else
                'Función que actualiza la última modificación de la estructura documental
                cEstructDoc = New EstructuraDocumental
                ' Runs before the state insert, and it receives only the id, not dbTrans.
                cEstructDoc.ActualizaUltimaModificacionFechaEstructuraDocumentalArchivosVisados(iIdObjetoWorkflow)

                'Grabar Estado Preparado para retirar
                Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.PreparadoParaRetirar)

                'ponemos que el título se quede en esta variable!!!!!
                iIdTitulo = objDocumento.iDameIdTituloDocumento(dbTrans, iIdObjetoWorkflow)
                ' Uses the same two-flag gate as the physical branch; if either check returns
                ' False, no retirement notice is sent.
                If Utilidad.ComprobarSiGeneraAvisosEconomicos(dbTrans, iIdObjetoWorkflow) Then 'Cuadre renuncias tf
                    bCorporativoOcultoGenerarCopias = Utilidad.ComprobarSiGeneraCopias(dbTrans, iIdObjetoWorkflow)
                    If bCorporativoOcultoGenerarCopias Then 'Cuadre renuncias tf
                        GestorAviso.GeneraAvisosRetirarDocumento(iIdObjetoWorkflow, "WORKFLOW")
                    End If
                End If
                ' The title id read through objDocumento decides whether the extra certificate
                ' notice is generated; this check happens only in this branch.
                If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTitulo) Then
                    GestorAviso.GenerarAvisoCfoVisadoParaBellarex(iIdObjetoWorkflow, "WORKFLOW")
                End If
                'Tenemos que tirar de envio de administración
                dsDocumento = Utilidad.GetEnvioAdministracionDocumento(iIdObjetoWorkflow)
                ' Each AndAlso guards the next step. A Nothing DataSet, no tables, no rows or a
                ' DBNull Envio_Administracion skips the block without throwing. Only the first row
                ' is read, and only a value of 1 authorises the download.
                If Not dsDocumento Is Nothing AndAlso dsDocumento.Tables.Count > 0 AndAlso dsDocumento.Tables(0).Rows.Count > 0 AndAlso _
                Not dsDocumento.Tables(0).Rows(0)("Envio_Administracion") Is DBNull.Value AndAlso _
                CInt(dsDocumento.Tables(0).Rows(0)("Envio_Administracion")) = 1 Then
                    ' cEstructDoc was created at the start of this same branch, so it is set here.
                    ' Id_Expediente and Id_Documento come from the same first row and go through
                    ' CInt.
                    cEstructDoc.AutorizarDescargaDocumentoTodosColegiados(CInt(dsDocumento.Tables(0).Rows(0)("Id_Expediente")), _
                                                                          CInt(dsDocumento.Tables(0).Rows(0)("Id_Documento")), _
                                                                          "WORKFLOW")
                End If
            End If
            'Libro Incidencias
            If iIdTitulo = 125 AndAlso Not Utilidad.ComprobarTratamientoFisicoLibroIncidencias(dbTrans, iIdObjetoWorkflow) Then
                ' Aqui determinamos si el documento tiene vinculo con visados en el libro de incidencias.
                GestorAviso = New Avisos.GestorAvisos
                ' This block runs after either branch, but iIdTitulo is assigned only in the
                ' non-physical one. For a physical-treatment document it is 0, so title 125 never
                ' matches. Title 125 also needs ComprobarTratamientoFisicoLibroIncidencias to
                ' return False.
                GestorAviso.GenerarAvisosLibroIncidencias(iIdObjetoWorkflow, "WORKFLOW")

            End If
        Catch excp As BusinessException

        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            GestorAviso = Nothing
            objConceptosEconomicosDocumento = Nothing
        End Try
    End Sub

    ''Estado PendienteARetirar
    Public Sub EsperandoARetirar(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Insert only; RetiradoPendientePagar and Retirado both delete EsperandoARetirar.
        Try
            'Grabar Estado EsperandoARetirar
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoARetirar)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado PendienteARetirar
    Public Sub EsperandoAAlmacenar(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Insert only; Almacenado deletes EsperandoAAlmacenar.
        Try
            'Grabar Estado EsperandoAAlmacenar
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoAAlmacenar)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado EsperandoARecuperarAlmacen
    Public Sub EsperandoARecuperarAlmacen(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Insert only; RecuperadoAlmacen deletes EsperandoARecuperarAlmacen.
        Try
            'Grabar Estado EsperandoRecuperarAlmacen
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoARecuperarAlmacen)

        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub



    ''Estado RetiradoPendientePagar
    Public Sub RetiradoPendientePagar(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        Try
            'Grabar Estado RetiradoPendientePagar
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.RetiradoPendientePagar)
            ' Clears the EsperandoARetirar written by EsperandoARetirar, just as Retirado does.
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoARetirar)

        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Retirado
    Public Sub Retirado(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        Dim bTemp As Boolean
        Dim cEstr As EstructuraDocumental
        Dim cNav As GestionEconomica.Navision
        Try
            'Grabar Estado Retirado
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.RetiradoPendientePagar)
            ' Both RetiradoPendientePagar and Retirado are inserted, so after this call the
            ' document holds the pending-payment state together with Retirado.
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Retirado)
            'Borrar el estado Esperando a retirar
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoARetirar)
            cNav = New GestionEconomica.Navision
            ' Receives the id and the constant 1 but not dbTrans. It runs after the state writes,
            ' so a throw here is logged and surfaces as LogSavedException after those writes are
            ' already in the caller's transaction.
            cNav.ActualizaRetiradoDeEfectosDocumento(iIdObjetoWorkflow, 1)
            ''  Borrar Carpeta Temporal Publicacion de documento
            Try
                ' Any exception in this inner block, including one from the lookup itself, is
                ' caught and discarded, so the folder step cannot stop the transition. The
                ' delivery folder is removed only when the document has no physical treatment.
                bTemp = Utilidad.ComprobarTratamientoFisicoDocumento(dbTrans, iIdObjetoWorkflow)
                If (bTemp = False) Then
                    cEstr = New EstructuraDocumental()
                    cEstr.BorrarCarpetaFisicaEntrega(dbTrans, iIdObjetoWorkflow)
                End If


            Catch ex2 As Exception

            End Try
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' cEstr stays Nothing when the folder branch was skipped; clearing it here only drops
            ' the reference.
            cEstr = Nothing
            cNav = Nothing
        End Try
    End Sub


    ''Estado Abonado
    Public Sub Almacenado(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Counterpart of RecuperadoAlmacen: each method inserts its own state and deletes the
        ' other's, so storing and recovering can alternate without both states being present.
        Try
            'Grabar Estado Almacenado
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Almacenado)
            'Borrar el estado Esperando a almacenar
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoAAlmacenar)
            ''Borramos el estado Recuperado de almacen
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.RecuperadoAlmacen)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''Estado Abonado
    Public Sub RecuperadoAlmacen(ByVal dbTrans As System.Data.IDbTransaction, _
                          ByVal iIdObjetoWorkflow As Integer)
        ' Besides deleting Almacenado, this also clears the EsperandoARecuperarAlmacen written by
        ' EsperandoARecuperarAlmacen, which completes that request.
        Try
            'Grabar Estado RecuperadoAlmacen
            Utilidad.InsertarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.RecuperadoAlmacen)
            'Borrar el estado jubilado(Archivo)
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.Almacenado)
            'Borrar el estado jubilado(Archivo) en proceso
            Utilidad.BorrarEstado(dbTrans, iIdObjetoWorkflow, EstadosDocumento.EsperandoARecuperarAlmacen)
        Catch excp As LogSavedException
            Throw excp
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
End Class
