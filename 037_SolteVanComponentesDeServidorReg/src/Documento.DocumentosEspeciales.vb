Imports Generic.Databases
Imports Generic.Reports
Imports Generic.ServiceComponents
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Funciones
Imports Generic.Log.Server.LogServer
Imports Generic.Log

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Métodos Públicos"

    Public Sub RealizarAccionesDocumentosEspeciales(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                      ByVal iEstadoDocumento As Constantes.EstadosDocumento, ByVal sUsuario As String)

        'documentos especiales:
        'Id	Codigo	Nombre	**ESTADO INICIAL**
        '91	23	Petición de Diligencia: Revisión de Certificados	CFO entregado por el TORTAFEN, pendiente de traslado a la Adm. Pública.
        '96	24	Petición de Diligencia: Verificación de Obras	CFO entregado en la Administración Pública, pendiente de traslado a Técnico
        '97	25	Petición de Diligencia: Revisión de Certificados del CFO Final	CFO Final  entregado por el TORTAFEN, pendiente de traslado a la Adm. Pública.
        '213	105	Petición de Diligencia: Visado CFO inicial	
        '214	106	Petición de Diligencia: Visado CFO final	
        '215	107	Petición de Diligencia: Visado CFO Verificación de Obras	
        '124	43	Libro de Órdenes	
        '125	66	Libro de Incidencias	
        '95	18	Petición de Diligencia: Visado	

        Dim odsDatosLibroOrdenes As DataSet
        Dim oDts As DataSet
        Dim oExpedientes As Expediente

        Try

            ' The branch is picked by the title of the document inside this case, not by
            ' iIdDocumento itself. A title or state not listed below falls through and nothing
            ' is done.
            Select Case iDameIdTituloDocumento(iIdExpediente, iIdDocumento)

                'DOCUMENTO ESPECIAL CFO RevisionDiligencia
                Case ENUM_DOCUMENTO_GENERICO.ECFODIL91_RevisionDiligenciaCFO
                    'DOCUMENTO ESPECIAL CFO RevisionDiligencia. Condicionales:
                    '1) iEstadoDocumento = PendienteModificacionTecnica
                    '1) iEstadoDocumento = Aprobado Tecnico

                    '"Control de la Diligencia en el Ayuntamiento" (9163) (IdTramite: 2)
                    Select Case iEstadoDocumento
                        ' Only this state reads the diligence first. Status 4 is set only when
                        ' a CFO_Diligencia row exists and its Id_Estatus_Diligencia is not 2.
                        ' With no row, status 4 is never set.
                        Case Constantes.EstadosDocumento.PendienteModificacionTecnica
                            oDts = New DataSet

                            'Obtenemos la Diligencia de la tabla CFO_Diligencia

                            Dim oRsCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                            ' The table is filled under the name "CFO_Diligencia", and the
                            ' check below looks it up by that same name. If only one of the
                            ' two names is changed, the lookup finds no table and the update
                            ' is skipped.
                            Database.Item("DBCentral").GetDataSetFromQuery(oRsCmd, oDts, "CFO_Diligencia")

                            'Si la diligencia no existe o ya está denegado no actualizamos el expediente.
                            If (Not (oDts Is Nothing)) AndAlso Not (oDts.Tables("CFO_Diligencia") Is Nothing) AndAlso _
                                oDts.Tables("CFO_Diligencia").Rows.Count > 0 AndAlso _
                                (oDts.Tables("CFO_Diligencia").Rows(0)("Id_Estatus_Diligencia") <> CType(2, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia)) Then

                                'Se actualiza el estado de las diligencias
                                ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                              -1, -1, "", 1, -1, sUsuario)

                            End If

                        ' Unlike the state above, no diligence is read here. Status 4 is set
                        ' even when the current status is 2.
                        Case Constantes.EstadosDocumento.AprobadoTecnico
                            'Se actualiza el estado de las diligencias
                            ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                          -1, -1, "", 1, -1, sUsuario)
                    End Select

                    'DOCUMENTO ESPECIAL CFO Verificación de Obras
                Case ENUM_DOCUMENTO_GENERICO.CFOFinalPrevisado96


                    'DOCUMENTO ESPECIAL CFO RevisionDiligencia. Condicionales:
                    '1) iEstadoDocumento = PendienteModificacionTecnica
                    '1) iEstadoDocumento = Aprobado Tecnico

                    '"Control de la Diligencia en el Ayuntamiento" (9163) (IdTramite: 2)
                    Select Case iEstadoDocumento
                        ' Same read-then-update block as for title 91. The copies for titles
                        ' 96, 213, 215, 97 and 214 must be changed together to keep these
                        ' titles behaving alike.
                        Case Constantes.EstadosDocumento.PendienteModificacionTecnica
                            oDts = New DataSet

                            'Obtenemos la Diligencia de la tabla CFO_Diligencia

                            Dim oRsCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                            Database.Item("DBCentral").GetDataSetFromQuery(oRsCmd, oDts, "CFO_Diligencia")

                            'Si la diligencia no existe o ya está denegado no actualizamos el expediente.
                            If (Not (oDts Is Nothing)) AndAlso Not (oDts.Tables("CFO_Diligencia") Is Nothing) AndAlso _
                                oDts.Tables("CFO_Diligencia").Rows.Count > 0 AndAlso _
                                (oDts.Tables("CFO_Diligencia").Rows(0)("Id_Estatus_Diligencia") <> CType(2, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia)) Then

                                'Se actualiza el estado de las diligencias
                                ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                              -1, -1, "", 1, -1, sUsuario)

                            End If

                        Case Constantes.EstadosDocumento.AprobadoTecnico
                            'Se actualiza el estado de las diligencias
                            ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                          -1, -1, "", 1, -1, sUsuario)
                    End Select


                Case ENUM_DOCUMENTO_GENERICO.ECFOInicialVisado213

                    'DOCUMENTO ESPECIAL CFO RevisionDiligencia. Condicionales:
                    '1) iEstadoDocumento = PendienteModificacionTecnica
                    '1) iEstadoDocumento = Aprobado Tecnico

                    '"Control de la Diligencia en el Ayuntamiento" (9163) (IdTramite: 2)
                    Select Case iEstadoDocumento
                        ' Same guarded update as the other CFO titles. Status 2 blocks it, and
                        ' so does a missing row.
                        Case Constantes.EstadosDocumento.PendienteModificacionTecnica
                            oDts = New DataSet

                            'Obtenemos la Diligencia de la tabla CFO_Diligencia

                            Dim oRsCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                            Database.Item("DBCentral").GetDataSetFromQuery(oRsCmd, oDts, "CFO_Diligencia")

                            'Si la diligencia no existe o ya está denegado no actualizamos el expediente.
                            If (Not (oDts Is Nothing)) AndAlso Not (oDts.Tables("CFO_Diligencia") Is Nothing) AndAlso _
                                oDts.Tables("CFO_Diligencia").Rows.Count > 0 AndAlso _
                                (oDts.Tables("CFO_Diligencia").Rows(0)("Id_Estatus_Diligencia") <> CType(2, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia)) Then

                                'Se actualiza el estado de las diligencias
                                ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                              -1, -1, "", 1, -1, sUsuario)

                            End If

                        Case Constantes.EstadosDocumento.AprobadoTecnico
                            'Se actualiza el estado de las diligencias
                            ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                          -1, -1, "", 1, -1, sUsuario)
                    End Select


                Case ENUM_DOCUMENTO_GENERICO.PetDiligenciaVisadoCFOFinalVerifObras215
                    'DOCUMENTO ESPECIAL Visado de CFO Final de Verificación de Obras. Condicionales:
                    '1) iEstadoDocumento = PendienteModificacionTecnica
                    '1) iEstadoDocumento = Aprobado Tecnico
                    '"Control de la Diligencia en el Ayuntamiento" (9163) (IdTramite: 2)
                    Select Case iEstadoDocumento
                        ' Same guarded update as the other CFO titles. Status 2 blocks it, and
                        ' so does a missing row.
                        Case Constantes.EstadosDocumento.PendienteModificacionTecnica
                            oDts = New DataSet

                            'Obtenemos la Diligencia de la tabla CFO_Diligencia

                            Dim oRsCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                            Database.Item("DBCentral").GetDataSetFromQuery(oRsCmd, oDts, "CFO_Diligencia")

                            'Si la diligencia no existe o ya está denegado no actualizamos el expediente.
                            If (Not (oDts Is Nothing)) AndAlso Not (oDts.Tables("CFO_Diligencia") Is Nothing) AndAlso _
                                oDts.Tables("CFO_Diligencia").Rows.Count > 0 AndAlso _
                                (oDts.Tables("CFO_Diligencia").Rows(0)("Id_Estatus_Diligencia") <> CType(2, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia)) Then

                                'Se actualiza el estado de las diligencias
                                ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                              -1, -1, "", 1, -1, sUsuario)

                            End If

                        Case Constantes.EstadosDocumento.AprobadoTecnico
                            'Se actualiza el estado de las diligencias
                            ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                          -1, -1, "", 1, -1, sUsuario)
                    End Select

                Case ENUM_DOCUMENTO_GENERICO.ECFOActaFinalVisado97                        'DOCUMENTO ESPECIAL CFO RevisionDiligencia. Condicionales:
                    '1) iEstadoDocumento = PendienteModificacionTecnica
                    '1) iEstadoDocumento = Aprobado Tecnico

                    '"Control de la Diligencia en el Ayuntamiento" (9163) (IdTramite: 2)
                    Select Case iEstadoDocumento
                        ' Same guarded update as the other CFO titles. Status 2 blocks it, and
                        ' so does a missing row.
                        Case Constantes.EstadosDocumento.PendienteModificacionTecnica
                            oDts = New DataSet

                            'Obtenemos la Diligencia de la tabla CFO_Diligencia

                            Dim oRsCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                            Database.Item("DBCentral").GetDataSetFromQuery(oRsCmd, oDts, "CFO_Diligencia")

                            'Si la diligencia no existe o ya está denegado no actualizamos el expediente.
                            If (Not (oDts Is Nothing)) AndAlso Not (oDts.Tables("CFO_Diligencia") Is Nothing) AndAlso _
                                oDts.Tables("CFO_Diligencia").Rows.Count > 0 AndAlso _
                                (oDts.Tables("CFO_Diligencia").Rows(0)("Id_Estatus_Diligencia") <> CType(2, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia)) Then

                                'Se actualiza el estado de las diligencias
                                ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                              -1, -1, "", 1, -1, sUsuario)

                            End If

                        Case Constantes.EstadosDocumento.AprobadoTecnico
                            'Se actualiza el estado de las diligencias
                            ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                          -1, -1, "", 1, -1, sUsuario)
                    End Select

                Case ENUM_DOCUMENTO_GENERICO.ECFOFINALVisado214

                    'DOCUMENTO ESPECIAL CFO RevisionDiligencia. Condicionales:
                    '1) iEstadoDocumento = PendienteModificacionTecnica
                    '1) iEstadoDocumento = Aprobado Tecnico

                    '"Control de la Diligencia en el Ayuntamiento" (9163) (IdTramite: 2)
                    Select Case iEstadoDocumento
                        ' Same guarded update as the other CFO titles. Status 2 blocks it, and
                        ' so does a missing row.
                        Case Constantes.EstadosDocumento.PendienteModificacionTecnica
                            oDts = New DataSet

                            'Obtenemos la Diligencia de la tabla CFO_Diligencia

                            Dim oRsCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                            Database.Item("DBCentral").GetDataSetFromQuery(oRsCmd, oDts, "CFO_Diligencia")

                            'Si la diligencia no existe o ya está denegado no actualizamos el expediente.
                            If (Not (oDts Is Nothing)) AndAlso Not (oDts.Tables("CFO_Diligencia") Is Nothing) AndAlso _
                                oDts.Tables("CFO_Diligencia").Rows.Count > 0 AndAlso _
                                (oDts.Tables("CFO_Diligencia").Rows(0)("Id_Estatus_Diligencia") <> CType(2, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia)) Then

                                'Se actualiza el estado de las diligencias
                                ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                              -1, -1, "", 1, -1, sUsuario)

                            End If

                        Case Constantes.EstadosDocumento.AprobadoTecnico
                            'Se actualiza el estado de las diligencias
                            ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, CType(4, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia), _
                                                          -1, -1, "", 1, -1, sUsuario)
                    End Select


                    'DOCUMENTO ESPECIAL Petición de Diligencia Visado
                Case ENUM_DOCUMENTO_GENERICO.PeticionDiligenciaVisado95
                    'DOCUMENTO ESPECIAL Petición de Diligencia Visado.Condicionales:
                    '1) iEstadoDocumento = PendienteModificacionTecnica
                    '2) iEstadoDocumento = AprobadoTecnico

                    '1) iEstadoDocumento = PendienteModificacionTecnica
                    'Se actualiza el estado de las diligencias de los CFO_TORTAFEN (Modificación Técnica)
                    '"Control de la Diligencia en el Ayuntamiento" (9163) (IdTramite: 2)
                    Select Case iEstadoDocumento

                        ' Unlike the CFO titles above, this sets EnRevisionVisadoCFOCOAG95 and
                        ' swaps the last two numeric arguments to -1, 1 instead of 1, -1.
                        ' Making it match the other titles would change which flag is
                        ' recorded.
                        Case Constantes.EstadosDocumento.PendienteModificacionTecnica

                            'ACTUALIZAMOS EL ESTADO DEL  CFO DILIGENCIA (EnRevisiónVisadoCFOCOAG95 con el  Identificador MODIFICACIÓN TéCNICA)
                            ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.EnRevisionVisadoCFOCOAG95, _
                                                          -1, -1, "", -1, 1, sUsuario)

                        ' On approval a new diligence is generated with type 2 instead of
                        ' updating the current one. Each approval of this title therefore
                        ' creates one.
                        Case Constantes.EstadosDocumento.AprobadoTecnico
                            '2) iEstadoDocumento = AprobadoTecnico
                            '"Letrado" (91) (IdTramite: 1)

                            'Generamos la diligencia de Visado en el TORTAFEN
                            GenerarCFODiligenciaPorTORTAFEN(Nothing, iIdExpediente, iIdDocumento, 2, sUsuario)

                    End Select


                    'DOCUMENTO ESPECIAL Libro de Órdenes
                Case ENUM_DOCUMENTO_GENERICO.LIBORD124_LibroOrdenes    'LIBRO DE ÓRDENES
                    Select Case iEstadoDocumento

                        Case Constantes.EstadosDocumento.AprobadoTecnico

                            'Obtenemos los datos del libro de órdenes con el que se va a generar, luego lo llamamos
                            oExpedientes = New Expediente


                            odsDatosLibroOrdenes = New DataSet
                            ' The empty DataSet made on the line above is replaced by the one
                            ' returned here.
                            odsDatosLibroOrdenes = oExpedientes.GetDatosLibroOrdenes(iIdExpediente, iIdDocumento, 2)

                            ' Every Select call re-runs the "Id_Documento = ..." filter and
                            ' takes the first match. If several rows share this document id,
                            ' only the first one decides the state and supplies Id_Orden and
                            ' Id_Tipo_Formato. The book is reissued only when that row is
                            ' PendienteFirma or Instado.
                            If Not odsDatosLibroOrdenes Is Nothing And _
                                odsDatosLibroOrdenes.Tables.Count > 0 AndAlso _
                                odsDatosLibroOrdenes.Tables(0).Rows.Count > 0 AndAlso _
                                odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento).Length > 0 Then

                                'Al actualizar un estado del libro de órdenes a ENVIADO, sólo realizamos la emisión del documento si
                                'ANTES no estaba PENDIENTE_FIRMA, para evitar que cada vez que se firme se genere
                                'una nueva versión.
                                If odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Estado") = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.PendienteFirma OrElse _
                                   odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Estado") = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Instado Then

                                    'reemitimos los libros de órdenes pendientes a enviar cuyo documento se acaba de aprobar
                                    oExpedientes.EmitirLibroOrdenes(iIdExpediente, iIdDocumento, odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Id_Orden"), _
                                                                   odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Id_Tipo_Formato"), _
                                                                   odsDatosLibroOrdenes, _
                                                                   False, sUsuario, -1)
                                End If

                            End If

                    End Select

                    'DOCUMENTO ESPECIAL LibroOrdenes10
                Case ENUM_DOCUMENTO_GENERICO.LIBORD225_LibroOrdenesIXMEVIO


                    ' Only AprobadoTecnico acts for this title. The other states leave the
                    ' order book untouched.
                    Select Case iEstadoDocumento
                        Case Constantes.EstadosDocumento.AprobadoTecnico
                            'Tratamiento específico para el documento de Firma Ixmevio
                            oExpedientes = New Expediente

                            'Obtenemos los datos del libro de órdenes con el que se va a generar, luego lo llamamos
                            odsDatosLibroOrdenes = New DataSet
                            ' Same lookup as for the plain order book, with the same argument
                            ' 2. Emission is still limited to PendienteFirma or Instado.
                            odsDatosLibroOrdenes = oExpedientes.GetDatosLibroOrdenes(iIdExpediente, iIdDocumento, 2)

                            ' When the row's format is IXMEVIO_FirmaColegio,
                            ' EmitirLibroOrdenesIXMEVIO is used, and it takes no format, flag or
                            ' -1 arguments. Every other format goes through the same
                            ' EmitirLibroOrdenes call as the plain order book.
                            If Not odsDatosLibroOrdenes Is Nothing And _
                                odsDatosLibroOrdenes.Tables.Count > 0 AndAlso _
                                odsDatosLibroOrdenes.Tables(0).Rows.Count > 0 AndAlso _
                                odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento).Length > 0 Then

                                'Al actualizar un estado del libro de órdenes a ENVIADO, sólo realizamos la emisión del documento si
                                'ANTES no estaba PENDIENTE_FIRMA y y si la originaria no es ixmevio para firmar, para evitar que cada vez que se firme se genere
                                'una nueva versión.
                                If odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Estado") = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.PendienteFirma OrElse _
                                   odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Estado") = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Instado Then
                                    'Si el documento Originario no es IXMEVIO para firma, lo ejecuto igualmente.
                                    If odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Id_Tipo_Formato") <> ComponentesDeServidor.Constantes.TiposFormatosLO.IXMEVIO_FirmaColegio Then
                                        'reemitimos los libros de órdenes pendientes a enviar cuyo documento se acaba de aprobar
                                        oExpedientes.EmitirLibroOrdenes(iIdExpediente, iIdDocumento, odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Id_Orden"), _
                                                                       odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Id_Tipo_Formato"), _
                                                                       odsDatosLibroOrdenes, _
                                                                       False, sUsuario, -1)
                                    Else
                                        'Si el documento es un libro de ordenes de firma ixmevio, se adjunta el archivo ixmevio ya firmado por el Redactor o el visado.
                                        oExpedientes.EmitirLibroOrdenesIXMEVIO(iIdExpediente, iIdDocumento, odsDatosLibroOrdenes.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Id_Orden"), odsDatosLibroOrdenes, sUsuario)
                                    End If
                                End If
                            End If
                    End Select

                    'DOCUMENTO ESPECIAL LibroIncidencias10
                Case ENUM_DOCUMENTO_GENERICO.LIBORDINCID125_LibroIncidencias         'LIBRO DE INCIDENCIAS.

                    ' Only AprobadoTecnico acts. The incident book is handled by
                    ' RealizarAccionesDocumentoLibroIncidenciasEnAprobadoTecnico, which is
                    ' also used by title 224.
                    Select Case iEstadoDocumento
                        Case Constantes.EstadosDocumento.AprobadoTecnico

                            'Para el documento libro de incidencias.
                            RealizarAccionesDocumentoLibroIncidenciasEnAprobadoTecnico(Nothing, iIdExpediente, iIdDocumento, sUsuario)

                    End Select

                    'DOCUMENTO ESPECIAL VisadoCFODocumental   
                Case ENUM_DOCUMENTO_GENERICO.VisadoCFODocumental224 'DILIGENCIA DE VISADO
                    Select Case iEstadoDocumento
                        ' This title uses the incident-book routine. Something is emitted only
                        ' if the incident-book data holds a row for this document in state
                        ' PendienteFirma or Instado.
                        Case Constantes.EstadosDocumento.AprobadoTecnico

                            ' Nothing is passed as the transaction, so this runs outside any
                            ' caller transaction.
                            RealizarAccionesDocumentoLibroIncidenciasEnAprobadoTecnico(Nothing, iIdExpediente, iIdDocumento, sUsuario)
                    End Select


            End Select


        Catch exLog As LogSavedException
            ' A LogSavedException is passed up as is, so the error is written to the log only
            ' once. Any other exception is logged here and then replaced by a new
            ' LogSavedException.
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The Finally block only drops references. No database or transaction state is
            ' touched.
            If Not oExpedientes Is Nothing Then
                oExpedientes = Nothing
            End If

            'Liberamos la memoria del dataset.
            If Not odsDatosLibroOrdenes Is Nothing Then
                odsDatosLibroOrdenes = Nothing
            End If

            'Liberamos la memoria del dataset.
            If Not oDts Is Nothing Then
                oDts = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Reissues an incident book when its row for this document is PendienteFirma or Instado.
    ''' Other states are left alone so that signing does not create another version. The states
    ''' are compared against the TiposEstadosLibroOrdenes values, and the id is read from the
    ''' Id_incidencia column.
    ''' </summary>
    Public Function RealizarAccionesDocumentoLibroIncidenciasEnAprobadoTecnico(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As DataSet

        Dim odsDatosLibroIncidencias As New DataSet

        'Obtenemos los datos del libro de incidencias con el que se va a generar, luego lo llamamos
        Dim oExpedientes As Expediente

        Try

            oExpedientes = New Expediente
            ' Argument 2 is the same value the order-book branches pass to
            ' GetDatosLibroOrdenes.
            odsDatosLibroIncidencias = oExpedientes.GetDatosLibroIncidencias(iIdExpediente, iIdDocumento, 2)

            ' As in the order-book branches, only the first row matching Id_Documento is used.
            ' If no row matches, nothing is emitted and no error is raised.
            If Not odsDatosLibroIncidencias Is Nothing And _
                odsDatosLibroIncidencias.Tables.Count > 0 AndAlso _
                odsDatosLibroIncidencias.Tables(0).Rows.Count > 0 AndAlso _
                odsDatosLibroIncidencias.Tables(0).Select("Id_Documento = " & iIdDocumento).Length > 0 Then

                'Al actualizar un estado del libro de incidencias a ENVIADO, sólo realizamos la emisión del documento si
                'ANTES no estaba PENDIENTE_FIRMA, para evitar que cada vez que se firme se genere
                'una nueva versión.
                If odsDatosLibroIncidencias.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Estado") = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.PendienteFirma OrElse _
                   odsDatosLibroIncidencias.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Estado") = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Instado Then

                    'reemitimos el libro de incidencias
                    oExpedientes.EmitirLibroIncidencias(iIdExpediente, iIdDocumento, odsDatosLibroIncidencias.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Id_incidencia"), _
                                                       odsDatosLibroIncidencias.Tables(0).Select("Id_Documento = " & iIdDocumento)(0).Item("Id_Tipo_Formato"), _
                                                       odsDatosLibroIncidencias, _
                                                       False, sUsuario, -1)

                End If
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs on every path, including after the exception has been rethrown.
            oExpedientes = Nothing
        End Try

    End Function


#Region "CFO Diligencia"


    ''' <summary>
    ''' Incidencia 4136.
    ''' Obtenemos los documentos  CFO iniciales y finales visados de un expediente.
    ''' </summary>
    Public Function DameDocumentosCFOVisadosEnExpediente(ByVal iIdExpediente As Integer) As DataSet
        ' Overload without a transaction. It passes Nothing, so the queries run outside any
        ' transaction.
        Try
            Return DameDocumentosCFOVisadosEnExpediente(Nothing, iIdExpediente)
        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Incidencia 4136.
    ''' Obtenemos los documentos  CFO iniciales y finales visados de un expediente y sus expedientes relacionados.
    ''' </summary>
    Public Function DameDocumentosCFOVisadosEnExpediente(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer) As DataSet
        ' Returns one DataSet holding the endorsed CFO documents of this case and of its
        ' related cases that are still in progress.
        Dim oCmd As IDbCommand
        Dim ods As New DataSet
        Dim odsExpRelacionado As New DataSet
        Dim IdDocumentos As String

        Dim odr As DataRow
        Dim oexpedientes As New Expediente
        Try


            'Obtenemos los documentos  CFO iniciales y finales visados. ||SOLO RECUPERAMOS LOS CFO_Previsados, NO RECUPERAMOS LOS PREVISADOS CON OBSERVACIONES. Por lo que el usuario no verá esta información en la provisional.
            IdDocumentos = CStr(ENUM_DOCUMENTO_GENERICO.CFOInicialPrevisado91) & "," & _
                CStr(ENUM_DOCUMENTO_GENERICO.CFOFinalPrevisado96) & "," & _
                CStr(ENUM_DOCUMENTO_GENERICO.CFOFinalPrevisado97)

            ' The title list is a comma-separated string handed to
            ' dbCmdSelectDocumentosPreviosVisados. It is built once and reused for every case
            ' queried below.
            IdDocumentos &= "," & CStr(ENUM_DOCUMENTO_GENERICO.ECFOInicialVisado213) & "," & _
               CStr(ENUM_DOCUMENTO_GENERICO.PetDiligenciaVisadoCFOFinalVerifObras215) & "," & _
               CStr(ENUM_DOCUMENTO_GENERICO.ECFOFINALVisado214)

            ' Title 95 is added last. The same list is used for this case and for each related
            ' case.
            IdDocumentos &= "," & CStr(ENUM_DOCUMENTO_GENERICO.PeticionDiligenciaVisado95)


            oCmd = Consultas.dbCmdSelectDocumentosPreviosVisados(iIdExpediente, IdDocumentos)
            ' The caller's transaction, or Nothing, is attached to each command so the reads
            ' follow the caller's transaction.
            oCmd.Transaction = dbtrans

            ' The case's own rows are read first into the "DocumentosCFOEnExp" table.
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, "DocumentosCFOEnExp")


            'Obtenemos los expedientes relacionados. Para recuperar los documentos de cfo real|verifobras
            odsExpRelacionado = oexpedientes.DameExpedientesRelacionados(iIdExpediente, ENUM_ESTADO_EXPS.EN_TRAMITE)

            'Obtenemos el resto de documentos de expedientes relacionados
            For Each odr In odsExpRelacionado.Tables("ExpedientesRelacionados").Rows

                ' Only cases returned for ENUM_ESTADO_EXPS.EN_TRAMITE are queried. Related
                ' cases in any other state add no rows.
                oCmd = Consultas.dbCmdSelectDocumentosPreviosVisados(odr("id_expediente"), IdDocumentos)
                oCmd.Transaction = dbtrans

                ' The same table name is used as for the case's own query, so callers read the
                ' rows of all cases under "DocumentosCFOEnExp".
                Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, "DocumentosCFOEnExp")

            Next

            'Retornamos los datos.
            Return ods


        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Denegamos la documentación del proceso de diligencia de Administración para que el técnico revise el escrito.
    ''' 1. Denegamos la tabla CFO_Diligencia  
    ''' 2. Actualizamos el estado del  CFO_Tramite para que le llegue al letrado.
    ''' 3. Borramos el archivo de la tabla Archivos_CFO
    ''' </summary>
    Public Function DenegarDiligenciaAdministracion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Boolean

        Dim dbTrans As IDbTransaction
        Dim dbCmd As IDbCommand

        Try
            ' The three steps run in one transaction: deny the diligence, update CFO_Tramite,
            ' delete the file. A failure in any step rolls back all three, and the method then
            ' returns False instead of throwing.
            dbTrans = Database.Item("DBCentral").OpenTransaction

            'Denegamos el cfo diligencia para que el técnico revise las modificaciones.
            dbCmd = Consultas.dbCmdUpdateCFODiligenciaDenegar(iIdExpediente, iIdDocumento, New Object() {sUsuario})
            ' Each command must be attached to dbTrans. A command left unattached would run
            ' outside the rollback.
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            'Actualizamos el estado de CFOTramite para que le llegue al letrado.
            ActualizarCFOTramite(dbTrans, iIdExpediente, iIdDocumento, 0, -1, "", sUsuario)

            'Borramos el archivo CFO
            dbCmd = Consultas.dbCmdDeleteArchivoDiligenciaCFO(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
            ' Commit happens only after the file row has been deleted. An earlier failure
            ' leaves the diligence not denied.
            dbTrans.Commit()
            Return True
        Catch exLog As LogSavedException
            ' If OpenTransaction itself fails, dbTrans is Nothing and there is nothing to roll
            ' back. A LogSavedException was logged before it reached here, so it is not logged
            ' again.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Return False
        Catch ex As Exception
            If Not (dbTrans Is Nothing) Then
                dbTrans.Rollback()
            End If
            ' Any other exception is logged here, after the rollback, and reported only
            ' through the False result.
            SaveErrorInLogFile(ex)
            Return False
        Finally
            ' Runs after commit and after rollback alike, so the transaction is closed on
            ' every path.
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            dbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Eliminamos la documentación del proceso de diligencia de Administración que aún no ha sido revisado por el técnico.
    ''' 1. Eliminamos la tabla CFO_Diligencia  
    ''' 2. Borramos el archivo de la tabla Archivos_CFO
    ''' </summary>
    Public Function EliminarSolicitudDiligenciaAdministracion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean

        ' Removes a request not yet reviewed by the technician. The diligence row and all its
        ' CFO files are deleted in one transaction. Unlike the deny path, CFO_Tramite is not
        ' touched and no user is recorded.
        Dim dbTrans As IDbTransaction
        Dim dbCmd As IDbCommand

        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction

            'Borramos la diligencia CFO.
            dbCmd = Consultas.dbCmdDeleteCFODiligencia(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            'Borramos los archivos CFO
            dbCmd = Consultas.dbCmdDeleteArchivosCFO(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTrans
            ' This deletes through dbCmdDeleteArchivosCFO, whereas the deny path deletes
            ' through dbCmdDeleteArchivoDiligenciaCFO.
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
            dbTrans.Commit()
            Return True
        Catch exLog As LogSavedException
            ' Same error handling as the deny path: roll back when a transaction exists, and
            ' return False.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Return False
        Catch ex As Exception
            If Not (dbTrans Is Nothing) Then
                dbTrans.Rollback()
            End If
            SaveErrorInLogFile(ex)
            Return False
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            dbCmd = Nothing
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Returns three values for stamping a CFO. Index 0 is a Boolean that is True when the
    ''' diligence status is 2. Index 1 is "case code,original document id", or "" when there is
    ''' no original. Index 2 is the endorsement date, or "01/01/1900" when there is no original.
    ''' </summary>
    Public Function DameParametrosParaSelladoCfo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Object()

        Dim oExp As New Documento
        Dim odtVisado As New DataTable
        Dim odsDil As New DataSet
        Dim OrsCmd As IDbCommand
        Dim bEsML As Boolean
        Dim iIdDocOriginal As Integer
        Dim iIdExpOriginal As Integer
        Dim sNombreCorto As String = ""
        ' This date and the empty short name are what the caller gets when cfo_tramite has no
        ' original document above 0.
        Dim sFechaVisado As String = "01/01/1900"

        ' Dim vRes(2) gives three slots, indices 0 to 2.
        Dim vRes(2) As Object

        Try

            oExp = New Documento()

            'obtenemos el dato de EsMl desde la diligencia cfo
            OrsCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
            ' The table name here is "CFO_Diligencias", not "CFO_Diligencia". The check below
            ' must use the same name.
            Database.Item("DBCentral").GetDataSetFromQuery(OrsCmd, odsDil, "CFO_Diligencias")

            ' With no diligence row bEsML stays False. Only status 2 sets it.
            If odsDil.Tables("CFO_Diligencias").Rows.Count > 0 Then
                If odsDil.Tables("CFO_Diligencias").Rows(0)("Id_Estatus_Diligencia") = CType(2, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia) Then
                    bEsML = True
                End If
            End If

            ' Both ids come from the same cfo_tramite row, keyed by case and document, through
            ' two separate reads.
            iIdDocOriginal = Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("Select Id_documento_original from cfo_tramite where id_expediente= " & iIdExpediente & " And id_documento=" & iIdDocumento))
            iIdExpOriginal = Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("Select Id_expediente_original from cfo_tramite where id_expediente=  " & iIdExpediente & " And id_documento=" & iIdDocumento))

            ' The code and date are filled only when the original document id is above 0.
            ' Otherwise the defaults are returned.
            If iIdDocOriginal > 0 Then
                Dim oExpedientes As New Documento
                Dim oExpediente As New Expediente

                'obtenemos el código de expedienteDesdeCodDocumento
                sNombreCorto = oExpediente.DameExpedienteCodigo(iIdExpOriginal) & "," & iIdDocOriginal.ToString()

                'obtenemos la fecha de visado desde ComprobarVisado. Esta será la fecha de visado para el sellado
                sFechaVisado = oExpedientes.ComprobarVisado(iIdExpOriginal, iIdDocOriginal).Rows(0)("fecha_visado")

            End If

        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        ' The result is filled after the Try, so it is returned only when no exception was
        ' raised above.
        vRes(0) = bEsML
        vRes(1) = sNombreCorto
        vRes(2) = sFechaVisado

        Return vRes

    End Function

#End Region


End Class
