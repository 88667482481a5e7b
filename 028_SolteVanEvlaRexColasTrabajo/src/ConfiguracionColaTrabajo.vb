' Builds the work queues for a document workflow screen: twelve pending queues and two final ones,
' each a ColaTrabajo carrying an Id, a resource key, a list of hidden grid columns and three
' delegates bound to this instance. ObtenerColasTrabajo calls every Cola* factory in a fixed order
' and passes the two resulting arrays to a new FormColasTrabajo. Each Fill and Count pair takes
' iDelegacion, two date strings and a user entity id and asks a fresh Documento server component
' for the documents, or the number of documents, in one EstadosWorkflow state. Each pending Accion
' method takes a selected DataRow and raises FormShow with a form opened on that record. The two
' final queues count real documents through a separate final-state query but fill their grid with
' a one-row message table, and every Try block logs unexpected exceptions remotely and rethrows
' them as LogSavedException.
Option Explicit On

Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.EvlaRex.ColasTrabajo.FormColasTrabajo
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental.AsistenteContestarExpediente
Imports Gui.Forms
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Resources

''' <summary>
''' Holds no instance fields, only two constants and one event, so one instance can build the queues
''' any number of times. The delegates stored in each ColaTrabajo point back at this instance, so
''' the FormShow handlers attached to it receive the forms raised by the actions of every queue it
''' built.
''' </summary>
Public Class ConfiguracionColaTrabajo

    ''' <summary>
    ''' Size of the colas array: Dim colas(NUM_COLAS - 1) gives an upper bound of 11, which means
    ''' twelve slots, indexes 0 to 11, one for each pending factory called in ObtenerColasTrabajo.
    ''' Adding a queue needs this value raised as well, or the assignment to colas(12) throws
    ''' IndexOutOfRangeException, which is then logged and rethrown as LogSavedException.
    ''' </summary>
    Private Const NUM_COLAS As Integer = 12
    ''' <summary>
    ''' Size of colasFinales: 2 gives slots 0 and 1, filled by ColaRetiradoFinal and
    ''' ColaAlmacenadoFinal. If this value is raised without a matching assignment, the extra slot
    ''' stays Nothing when the array reaches FormColasTrabajo.
    ''' </summary>
    Private Const NUM_COLAS_FINALES As Integer = 2

#Region "Eventos"

    ''' <summary>
    ''' Raised by each of the twelve pending Accion methods with the form it has just constructed
    ''' and bHasChildren set to True. This class never shows the form itself, so when no handler is
    ''' attached the form is built and nothing appears.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bHasChildren As Boolean)

#End Region ' Eventos

#Region "Métodos Públicos"

    'Obtencion del objeto ColasTrabajo
    Public Function ObtenerColasTrabajo() As FormColasTrabajo
        ' Calls each factory once per invocation, so every call produces new ColaTrabajo objects
        ' and new delegates. A failure in any single factory aborts the whole build, because no
        ' FormColasTrabajo is returned until both arrays are filled.
        Try
            'El numero de colas que nos pasan ha de coincidir con la constante global NUM_COLAS 
            Dim colas(NUM_COLAS - 1) As ColaTrabajo
            ' Final queues are kept in a separate array from the pending ones and are passed as
            ' the second constructor argument.
            Dim colasFinales(NUM_COLAS_FINALES - 1) As ColaTrabajo

            ' The order of these assignments, not the Id, decides each queue's array position.
            ' Index 0 holds Id 4, the ESTADO_NO_TRATADO queue, while indexes 1, 2 and 3 hold Ids
            ' 1, 2 and 3. From index 4 onward the Id is the index plus one, ending with index 11
            ' holding Id 12.
            colas(0) = ColaPendienteRevisar()
            colas(1) = ColaPendienteIncorporarAGestion()
            colas(2) = ColaPendienteRegistrar()
            colas(3) = ColaPendienteEnTramite()
            colas(4) = ColaPendienteAprobadoTecnico()
            colas(5) = ColaPendienteAprobadoTecnicoII()
            colas(6) = ColaPendienteModificacionesTecnicas()
            colas(7) = ColaPendienteBaremar()
            colas(8) = ColaPendienteDatosEconomicos()
            colas(9) = ColaPendienteSellar()
            colas(10) = ColaPendienteRetirar()
            colas(11) = ColaPendienteAlmacenar()

            ' The final queues continue the numbering with Ids 13 and 14, at indexes 0 and 1 of
            ' their own array.
            colasFinales(0) = ColaRetiradoFinal()
            colasFinales(1) = ColaAlmacenadoFinal()
            ' Pending queues go first and final queues second, which is the order the
            ' FormColasTrabajo constructor receives them in.
            Return New FormColasTrabajo(colas, colasFinales)
        Catch tfe As LogSavedException
            ' A LogSavedException coming from a factory has already been written to the remote
            ' log, so it is passed up as it is and not logged a second time.
            Throw tfe
        Catch ex As Exception
            ' Any other exception, such as an IndexOutOfRangeException from an array slot, is
            ' written to the remote log here and replaced by a new LogSavedException with no inner
            ' exception. The caller therefore only needs to catch that one type, and the original
            ' exception object goes no further.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#Region "Colas"

#Region "Cola Pendiente Revisar"

    ''' <summary>
    ''' Builds the queue with Id 4, listing documents in ESTADO_NO_TRATADO. It sits at colas(0) even
    ''' though its Id is 4, so any lookup of queues by Id cannot rely on array position.
    ''' </summary>
    Public Function ColaPendienteRevisar() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 4
            colaTrabajo.ResourceKey = "TextPendienteRevisar"
            ' AddressOf on an instance method binds the delegate to Me. As a result, the FormShow
            ' events raised inside AccionPendienteRevisar reach the handlers attached to the
            ' instance that built this queue.
            colaTrabajo.Fill = AddressOf FillPendienteRevisar
            colaTrabajo.Action = AddressOf AccionPendienteRevisar
            colaTrabajo.CountFunction = AddressOf CountPendienteRevisar

            ' Hides three columns, Fecha_Visado among them. The queues with Ids 1 to 7 share this
            ' list, while the queues from ColaPendienteBaremar onward hide only the two id
            ' columns.
            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento", "Fecha_Visado"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fetches the rows for the Id 4 queue by asking a new Documento for documents in
    ''' ESTADO_NO_TRATADO. iDelegacion, both date strings and iIdEntidadUsuario are passed through
    ''' unchanged, and this method does no checking of its own on them.
    ''' </summary>
    Public Function FillPendienteRevisar(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String,
                               ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_NO_TRATADO, iDelegacion, sFechaInicial,
                                                    sFechaFinal, iIdEntidadUsuario)
            ' Only the first table of the DataSet is returned. If ds is Nothing or holds no
            ' tables, this line throws, and the Catch below turns that into a logged
            ' LogSavedException instead of returning an empty table.
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Produces the number for the Id 4 queue through DameNumeroDocumentosEnEstadoWorkFlow, using
    ''' the same state and filters as FillPendienteRevisar. Count and Fill are separate server
    ''' calls, so a state changed in one must be copied to the other to keep the number matching the
    ''' rows.
    ''' </summary>
    Public Function CountPendienteRevisar(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_NO_TRATADO, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Opens the record behind a selected row. A row whose Tipo_Formato equals
    ''' TiposFormatos.TipoDinamico gets a FormEstructuraDocumental built from Id_expediente alone;
    ''' any other row gets a FormDocumentos built from Id_expediente and Id_Documento. In both cases
    ''' the new form is handed to FormShow.
    ''' </summary>
    Public Sub AccionPendienteRevisar(ByVal dRow As DataRow)
        Try
            ' Compares the Object cell value with the enum through late binding, so the row must
            ' contain a Tipo_Formato column. A missing column makes the DataRow indexer throw
            ' ArgumentException, which is then logged.
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                ' CInt converts the cell, so a DBNull or non-numeric Id_expediente throws
                ' InvalidCastException here. Lookup of a DataRow column by name falls back to a
                ' case-insensitive match, which lets "Id_expediente" find a column spelled
                ' "id_Expediente".
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                ' Non-dynamic formats need both ids, so this branch also needs an Id_Documento
                ' column that converts to an Integer.
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")),
                                                        CInt(dRow("Id_Documento")))
                ' True is passed as bHasChildren in both branches, as it is in every other pending
                ' Accion method.
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Pendiente Revisar

#Region "Cola Pendiente Incorporar a Gestion"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 1, placed at colas(1), listing documents in ESTADO_PRE_INCORPORADO_A_GESTION. It
    ''' hides the same three columns as the Id 4 queue.
    ''' </summary>
    Public Function ColaPendienteIncorporarAGestion() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 1
            colaTrabajo.ResourceKey = "TextPendienteIncorporarAGestion"
            colaTrabajo.Fill = AddressOf FillPendienteIncorporarAGestion
            colaTrabajo.Action = AddressOf AccionPendienteIncorporarAGestion
            colaTrabajo.CountFunction = AddressOf CountPendienteIncorporarAGestion

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento", "Fecha_Visado"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Uses the same query shape as FillPendienteRevisar but with ESTADO_PRE_INCORPORADO_A_GESTION
    ''' as the state. The four filters go to the server exactly as received.
    ''' </summary>
    Public Function FillPendienteIncorporarAGestion(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String, _
                                ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_PRE_INCORPORADO_A_GESTION, iDelegacion, _
                                                                     sFechaInicial, _
                                                                     sFechaFinal, _
                                                                     iIdEntidadUsuario)
            ' Only the first table is kept, and any further tables in the returned DataSet are
            ' discarded.
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Counts ESTADO_PRE_INCORPORADO_A_GESTION documents with the same four filters as the Fill
    ''' above. Both must name the same state for the queue's number to describe its rows.
    ''' </summary>
    Public Function CountPendienteIncorporarAGestion(ByVal iDelegacion As Number, ByVal sFechaInicial As String, ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_PRE_INCORPORADO_A_GESTION, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Branches the same way as AccionPendienteRevisar: dynamic-format rows open
    ''' FormEstructuraDocumental by expediente, and all other rows open FormDocumentos by expediente
    ''' and document.
    ''' </summary>
    Public Sub AccionPendienteIncorporarAGestion(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                ' Exceptions from the form constructors are caught in the same way as bad cell
                ' values: each is logged once and surfaces to the caller as LogSavedException.
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente incorporar a Gestion

#Region "Cola Pendiente Registrar"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 2 at colas(2), fed by documents in ESTADO_INCORPORADO_A_GESTION, the state without
    ''' the PRE_ prefix used by the Id 1 queue.
    ''' </summary>
    Public Function ColaPendienteRegistrar() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 2
            colaTrabajo.ResourceKey = "TextPendienteRegistrar"
            colaTrabajo.Fill = AddressOf FillPendienteRegistrar
            colaTrabajo.Action = AddressOf AccionPendienteRegistrar
            colaTrabajo.CountFunction = AddressOf CountPendienteRegistrar

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento", "Fecha_Visado"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Reads ESTADO_INCORPORADO_A_GESTION documents. A new Documento is created on every call, so
    ''' nothing is shared or cached between this Fill and the Count of the same queue.
    ''' </summary>
    Public Function FillPendienteRegistrar(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_INCORPORADO_A_GESTION, iDelegacion, _
                                                                             sFechaInicial, _
                                                                             sFechaFinal, _
                                                                             iIdEntidadUsuario)
            ' A DataSet with no tables makes Tables(0) throw IndexOutOfRangeException, which is
            ' then logged and becomes LogSavedException.
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Counts ESTADO_INCORPORADO_A_GESTION documents, using its own Documento instance, with the
    ''' same filters as FillPendienteRegistrar.
    ''' </summary>
    Public Function CountPendienteRegistrar(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_INCORPORADO_A_GESTION, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Row values are read with CInt, so a text id such as "15" converts to 15. An empty string or
    ''' a DBNull cell throws InvalidCastException before any form is created, and in that case no
    ''' FormShow is raised.
    ''' </summary>
    Public Sub AccionPendienteRegistrar(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente Registrar

#Region "Cola Pendiente En Tramite"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 3 at colas(3). From the next queue onward, each Id is its index in colas plus one.
    ''' </summary>
    Public Function ColaPendienteEnTramite() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 3
            colaTrabajo.ResourceKey = "TextPendienteEnTramite"
            colaTrabajo.Fill = AddressOf FillPendienteEnTramite
            colaTrabajo.Action = AddressOf AccionPendienteEnTramite
            colaTrabajo.CountFunction = AddressOf CountPendienteEnTramite

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento", "Fecha_Visado"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Lists documents in ESTADO_EN_TRAMITE, passing the filters through unchanged to
    ''' DameDocumentosEnEstadoWorkFlow.
    ''' </summary>
    Public Function FillPendienteEnTramite(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_EN_TRAMITE, iDelegacion, sFechaInicial, _
                                                                           sFechaFinal, iIdEntidadUsuario)
            ' Returns the server's first table directly, so the grid shows whatever columns the
            ' server includes, apart from those named in HiddenColumns.
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Counts ESTADO_EN_TRAMITE documents for the Id 3 queue with the same four filters as its
    ''' Fill.
    ''' </summary>
    Public Function CountPendienteEnTramite(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_EN_TRAMITE, iDelegacion, sFechaInicial, _
                                                                    sFechaFinal, iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' For a dynamic-format row only Id_expediente is read, so that branch does not need an
    ''' Id_Documento column.
    ''' </summary>
    Public Sub AccionPendienteEnTramite(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente En tramite

#Region "Cola Pendiente Aprobado Tecnico"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 5 at colas(4). Its Fill and Count are declared further down, beside those of the Id
    ''' 7 queue, and both query ESTADO_REVISION_TECNICA_FINALIZADA through the short overload.
    ''' </summary>
    Public Function ColaPendienteAprobadoTecnico() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 5
            colaTrabajo.ResourceKey = "TextPendienteAprobadoTecnico"
            colaTrabajo.Fill = AddressOf FillPendienteAprobadoTecnico
            colaTrabajo.Action = AddressOf AccionPendienteAprobadoTecnico
            colaTrabajo.CountFunction = AddressOf CountPendienteAprobadoTecnico

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento", "Fecha_Visado"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#End Region ' Cola Pendiente Aprobado Tecnico

#Region "Cola Pendiente Aprobado Tecnico II"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 6 at colas(5). It shares ESTADO_REVISION_TECNICA_FINALIZADA with the Id 5 queue,
    ''' but its Fill and Count call the longer Documento overloads, which take two extra arguments.
    ''' </summary>
    Public Function ColaPendienteAprobadoTecnicoII() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 6
            colaTrabajo.ResourceKey = "TextPendienteAprobadoTecnicoRet"
            colaTrabajo.Fill = AddressOf FillPendienteAprobadoTecnicoII
            colaTrabajo.Action = AddressOf AccionPendienteAprobadoTecnicoII
            colaTrabajo.CountFunction = AddressOf CountPendienteAprobadoTecnicoII

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento", "Fecha_Visado"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#End Region ' Cola Pendiente Aprobado Tecnico II

#Region "Cola Pendiente Modificaciones Tecnicas"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 7 at colas(6), listing ESTADO_EN_REVISION_TECNICO documents. This is the same state
    ''' the Id 6 queue passes inside its extra array argument.
    ''' </summary>
    Public Function ColaPendienteModificacionesTecnicas() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 7
            colaTrabajo.ResourceKey = "TextPendienteModificacionesTecnicas"
            colaTrabajo.Fill = AddressOf FillPendienteModificacionesTecnicas
            colaTrabajo.Action = AddressOf AccionPendienteModificacionesTecnicas
            colaTrabajo.CountFunction = AddressOf CountPendienteModificacionesTecnicas

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento", "Fecha_Visado"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fill for the Id 7 queue: queries ESTADO_EN_REVISION_TECNICO with the usual four filters.
    ''' </summary>
    Public Function FillPendienteModificacionesTecnicas(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_EN_REVISION_TECNICO, iDelegacion, _
                                                                            sFechaInicial, _
                                                                            sFechaFinal, iIdEntidadUsuario)
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fill for the Id 5 queue. It differs from FillPendienteAprobadoTecnicoII only in using the
    ''' short overload, with no state array and no third argument.
    ''' </summary>
    Public Function FillPendienteAprobadoTecnico(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_REVISION_TECNICA_FINALIZADA, iDelegacion, _
                                                                            sFechaInicial, _
                                                                            sFechaFinal, iIdEntidadUsuario)
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Count for the Id 7 queue, paired with FillPendienteModificacionesTecnicas, which sits three
    ''' methods above.
    ''' </summary>
    Public Function CountPendienteModificacionesTecnicas(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ' Like FillPendienteModificacionesTecnicas, this count calls the plain overload
            ' with the same state and filters.
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_EN_REVISION_TECNICO, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Count for the Id 5 queue on ESTADO_REVISION_TECNICA_FINALIZADA. It must stay on the same
    ''' overload and state as FillPendienteAprobadoTecnico.
    ''' </summary>
    Public Function CountPendienteAprobadoTecnico(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_REVISION_TECNICA_FINALIZADA, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Action for the Id 5 queue. It opens the same two forms, chosen by Tipo_Formato, as every
    ''' other pending queue.
    ''' </summary>
    Public Sub AccionPendienteAprobadoTecnico(ByVal dRow As DataRow)

        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If

        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Action for the Id 7 queue. Because the form is chosen by Tipo_Formato, rows from any queue
    ''' open the same kind of form for the same format.
    ''' </summary>
    Public Sub AccionPendienteModificacionesTecnicas(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente Modificaciones Tecnicas

#Region "PendienteAprobadoTecnicoII"

    ''' <summary>
    ''' Count for the Id 6 queue. Before the usual four filters it passes
    ''' ESTADO_REVISION_TECNICA_FINALIZADA as the first state, then a one-element EstadosWorkflow
    ''' array holding ESTADO_EN_REVISION_TECNICO, then Nothing. FillPendienteAprobadoTecnicoII
    ''' passes exactly the same values, so the two must be changed together.
    ''' </summary>
    Public Function CountPendienteAprobadoTecnicoII(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ' A new array is built on every call, so no array instance is shared between the Count
            ' and the Fill.
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_REVISION_TECNICA_FINALIZADA, _
                                                        New EstadosWorkflow() {EstadosWorkflow.ESTADO_EN_REVISION_TECNICO}, Nothing, _
                                                                iDelegacion, sFechaInicial, sFechaFinal, _
                                                                iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fill for the Id 6 queue. It calls the longer DameDocumentosEnEstadoWorkFlow overload with
    ''' the same leading state, the same one-element array and the same Nothing as
    ''' CountPendienteAprobadoTecnicoII.
    ''' </summary>
    Public Function FillPendienteAprobadoTecnicoII(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow( _
                                EstadosWorkflow.ESTADO_REVISION_TECNICA_FINALIZADA, _
                                New EstadosWorkflow() {EstadosWorkflow.ESTADO_EN_REVISION_TECNICO}, _
                                Nothing, iDelegacion, sFechaInicial, sFechaFinal, iIdEntidadUsuario)
            ' As in the short-overload Fills, only the first table is returned.
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Action for the Id 6 queue, identical in behaviour to AccionPendienteAprobadoTecnico.
    ''' </summary>
    Public Sub AccionPendienteAprobadoTecnicoII(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' PendienteAprobadoTecnicoII

#Region "Cola Pendiente Baremar"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 8 at colas(7), listing documents in ESTADO_PAHO_A_BAREMO. From this queue onward,
    ''' HiddenColumns names only id_Expediente and id_Documento, so Fecha_Visado is no longer in the
    ''' hidden list.
    ''' </summary>
    Public Function ColaPendienteBaremar() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 8
            colaTrabajo.ResourceKey = "TextPendienteBaremar"
            colaTrabajo.Fill = AddressOf FillPendienteBaremar
            colaTrabajo.Action = AddressOf AccionPendienteBaremar
            colaTrabajo.CountFunction = AddressOf CountPendienteBaremar

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fill for the Id 8 queue on ESTADO_PAHO_A_BAREMO. Any exception from the server call is
    ''' logged here before being rethrown as LogSavedException.
    ''' </summary>
    Public Function FillPendienteBaremar(ByVal iDelegacion As Number, _
                                   ByVal sFechaInicial As String, _
                                   ByVal sFechaFinal As String, _
                                   ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_PAHO_A_BAREMO, iDelegacion, _
                                                                               sFechaInicial, _
                                                                               sFechaFinal, _
                                                                               iIdEntidadUsuario)
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Count for the Id 8 queue, on the same state and filters as FillPendienteBaremar.
    ''' </summary>
    Public Function CountPendienteBaremar(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_PAHO_A_BAREMO, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Action for the Id 8 queue. The Tipo_Formato and id columns are read from the row even though
    ''' the id columns are hidden in the grid.
    ''' </summary>
    Public Sub AccionPendienteBaremar(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente Baremar

#Region "Cola Pendiente Datos Economicos"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 9 at colas(8), listing documents in ESTADO_BAREMADO.
    ''' </summary>
    Public Function ColaPendienteDatosEconomicos() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 9
            colaTrabajo.ResourceKey = "TextPendienteDatosEconomicos"
            colaTrabajo.Fill = AddressOf FillPendienteDatosEconomicos
            colaTrabajo.Action = AddressOf AccionPendienteDatosEconomicos
            colaTrabajo.CountFunction = AddressOf CountPendienteDatosEconomicos

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fill for the Id 9 queue. It reuses the short overload with ESTADO_BAREMADO and the four
    ''' filters unchanged.
    ''' </summary>
    Public Function FillPendienteDatosEconomicos(ByVal iDelegacion As Number, _
                                   ByVal sFechaInicial As String, _
                                   ByVal sFechaFinal As String, _
                                   ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_BAREMADO, iDelegacion, _
                                                                          sFechaInicial, _
                                                                          sFechaFinal, _
                                                                          iIdEntidadUsuario)
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Count for the Id 9 queue on ESTADO_BAREMADO, matching its Fill.
    ''' </summary>
    Public Function CountPendienteDatosEconomicos(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_BAREMADO, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Action for the Id 9 queue. When CInt fails on either id, the failure is logged with the
    ''' original exception and the caller receives only LogSavedException.
    ''' </summary>
    Public Sub AccionPendienteDatosEconomicos(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente Datos Economicos

#Region "Cola Pendiente Sellar"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 10 at colas(9), listing documents in ESTADO_EMITIDO.
    ''' </summary>
    Public Function ColaPendienteSellar() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 10
            colaTrabajo.ResourceKey = "TextPendienteSellar"
            colaTrabajo.Fill = AddressOf FillPendienteSellar
            colaTrabajo.Action = AddressOf AccionPendienteSellar
            colaTrabajo.CountFunction = AddressOf CountPendienteSellar

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fill for the Id 10 queue on ESTADO_EMITIDO, taking only the first table of the result.
    ''' </summary>
    Public Function FillPendienteSellar(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_EMITIDO, iDelegacion, _
                                                                             sFechaInicial, _
                                                                             sFechaFinal, _
                                                                             iIdEntidadUsuario)
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Count for the Id 10 queue on ESTADO_EMITIDO with the same filters as its Fill.
    ''' </summary>
    Public Function CountPendienteSellar(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_EMITIDO, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Action for the Id 10 queue. It raises FormShow once per call, with either a
    ''' FormEstructuraDocumental or a FormDocumentos, never both.
    ''' </summary>
    Public Sub AccionPendienteSellar(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente Sellar

#Region "Cola Pendiente Retirar"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 11 at colas(10), listing documents in ESTADO_PAGADO.
    ''' </summary>
    Public Function ColaPendienteRetirar() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 11
            colaTrabajo.ResourceKey = "TextPendienteRetirar"
            colaTrabajo.Fill = AddressOf FillPendienteRetirar
            colaTrabajo.Action = AddressOf AccionPendienteRetirar
            colaTrabajo.CountFunction = AddressOf CountPendienteRetirar

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fill for the Id 11 queue on ESTADO_PAGADO.
    ''' </summary>
    Public Function FillPendienteRetirar(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_PAGADO, iDelegacion, _
                                                                             sFechaInicial, _
                                                                             sFechaFinal, _
                                                                             iIdEntidadUsuario)
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Count for the Id 11 queue. Its fourth parameter is named iIdentidadUsuario, but it sits in
    ''' the same position as iIdEntidadUsuario in the Fill and is passed through the same way.
    ''' </summary>
    Public Function CountPendienteRetirar(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdentidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_PAGADO, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdentidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Action for the Id 11 queue, with the same two-form branching on Tipo_Formato.
    ''' </summary>
    Public Sub AccionPendienteRetirar(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente Retirar

#Region "Cola Pendiente Almacenar"

#Region "Funciones"

    ''' <summary>
    ''' Queue Id 12 at colas(11), the last pending queue, listing documents in ESTADO_RETIRADO.
    ''' </summary>
    Public Function ColaPendienteAlmacenar() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 12
            colaTrabajo.ResourceKey = "TextPendienteAlmacenar"
            colaTrabajo.Fill = AddressOf FillPendienteAlmacenar
            colaTrabajo.Action = AddressOf AccionPendienteAlmacenar
            colaTrabajo.CountFunction = AddressOf CountPendienteAlmacenar

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fill for the Id 12 queue. Here the first parameter is named iIdDelegacion, but it is the
    ''' same Number that the other Fills receive as iDelegacion.
    ''' </summary>
    Public Function FillPendienteAlmacenar(ByVal iIdDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Try
            Dim ds As DataSet
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ds = doc.DameDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_RETIRADO, iIdDelegacion, _
                                                                             sFechaInicial, _
                                                                             sFechaFinal, _
                                                                             iIdEntidadUsuario)
            ' Returns the first table of the ESTADO_RETIRADO result.
            Return ds.Tables(0)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Count for the Id 12 queue on ESTADO_RETIRADO. The final queue built by ColaAlmacenadoFinal
    ''' counts ESTADO_ALMACENADO instead.
    ''' </summary>
    Public Function CountPendienteAlmacenar(ByVal iIdDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoWorkFlow(EstadosWorkflow.ESTADO_RETIRADO, iIdDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Action for the Id 12 queue, the last pending action that raises FormShow.
    ''' </summary>
    Public Sub AccionPendienteAlmacenar(ByVal dRow As DataRow)
        Try
            If dRow("Tipo_Formato") = TiposFormatos.TipoDinamico Then
                Dim frmEstructuraDocumental As New FormEstructuraDocumental(CInt(dRow("Id_expediente")))
                RaiseEvent FormShow(frmEstructuraDocumental, True)
            Else
                Dim frmDocumentos As New FormDocumentos(CInt(dRow("Id_expediente")), _
                                                        CInt(dRow("Id_Documento")))
                RaiseEvent FormShow(frmDocumentos, True)
            End If
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region ' Acciones

#End Region ' Cola Pendiente Almacenar

#Region "Cola Retirado Final"

#Region "Funciones"

    ''' <summary>
    ''' Final queue Id 13 at colasFinales(0). Its number comes from a real server count, but its
    ''' grid is filled with a single message row built by dTableFicticiaConMensaje.
    ''' </summary>
    Public Function ColaRetiradoFinal() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 13
            colaTrabajo.ResourceKey = "TextRetiradoFinal"
            colaTrabajo.Fill = AddressOf FillRetiradoFinal
            colaTrabajo.Action = AddressOf AccionRetiradoFinal
            colaTrabajo.CountFunction = AddressOf CountRetiradoFinal

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Has no Try block of its own: dTableFicticiaConMensaje does its own logging and throws only
    ''' LogSavedException. The filter arguments are forwarded to it, and no server query is made for
    ''' rows.
    ''' </summary>
    Public Function FillRetiradoFinal(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Return dTableFicticiaConMensaje(iDelegacion, sFechaInicial, sFechaFinal, iIdEntidadUsuario)
    End Function

    ''' <summary>
    ''' Counts ESTADO_RETIRADO_FINAL documents through DameNumeroDocumentosEnEstadoFinalWorkFlow
    ''' rather than the call used by the pending queues. For example, if the server reports 5000
    ''' documents, the queue shows 5000 while its table holds one row.
    ''' </summary>
    Public Function CountRetiradoFinal(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoFinalWorkFlow(EstadosWorkflow.ESTADO_RETIRADO_FINAL, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' The only rows this queue's Fill produces carry just the Informacion column, so the
    ''' Tipo_Formato and id lookups used by the pending actions would throw on them.
    ''' </summary>
    Public Sub AccionRetiradoFinal(ByVal dRow As DataRow)
        ' Empty due to restrictions of grid responsabilities
    End Sub

#End Region ' Acciones

#End Region ' Cola Retirado Final

#Region "Cola Almacenado Final"

#Region "Funciones"

    ''' <summary>
    ''' Final queue Id 14 at colasFinales(1). Like Id 13, it pairs a real final-state count with the
    ''' one-row message table.
    ''' </summary>
    Public Function ColaAlmacenadoFinal() As ColaTrabajo
        Try
            Dim colaTrabajo As New ColaTrabajo

            colaTrabajo.Id = 14
            colaTrabajo.ResourceKey = "TextAlmacenadoFinal"
            colaTrabajo.Fill = AddressOf FillAlmacenadoFinal
            colaTrabajo.Action = AddressOf AccionAlmacenadoFinal
            colaTrabajo.CountFunction = AddressOf CountAlmacenadoFinal

            colaTrabajo.HiddenColumns = New String() {"id_Expediente", "id_Documento"}

            Return colaTrabajo
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns the same message table as FillRetiradoFinal, built anew on each call.
    ''' </summary>
    Public Function FillAlmacenadoFinal(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As DataTable
        Return dTableFicticiaConMensaje(iDelegacion, sFechaInicial, sFechaFinal, iIdEntidadUsuario)
    End Function

    ''' <summary>
    ''' Counts ESTADO_ALMACENADO documents through DameNumeroDocumentosEnEstadoFinalWorkFlow, the
    ''' same final-state call that CountRetiradoFinal uses with ESTADO_RETIRADO_FINAL.
    ''' </summary>
    Public Function CountAlmacenadoFinal(ByVal iDelegacion As Number, _
                                  ByVal sFechaInicial As String, _
                                  ByVal sFechaFinal As String, _
                                  ByVal iIdEntidadUsuario As Integer) As Integer
        Try
            Dim doc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            Return doc.DameNumeroDocumentosEnEstadoFinalWorkFlow(EstadosWorkflow.ESTADO_ALMACENADO, iDelegacion, _
                                                                    sFechaInicial, _
                                                                    sFechaFinal, _
                                                                    iIdEntidadUsuario)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region ' Funciones

#Region "Acciones"

    ''' <summary>
    ''' Left without a body for the same reason as AccionRetiradoFinal: the message row has no
    ''' columns that could open a form.
    ''' </summary>
    Public Sub AccionAlmacenadoFinal(ByVal dRow As DataRow)
        ' Empty due to restrictions of grid responsabilities
    End Sub

#End Region ' Acciones

#End Region ' Cola ALmacenado Final

    ' Creates and returns a dummy table to send as parameter to cola trabajo from FillFunctions
    Private Function dTableFicticiaConMensaje(ByVal iDelegacion As Generic.ServiceComponents.Number, ByVal sFechaInicial As String, _
                                              ByVal sFechaFinal As String, ByVal iIdEntidadUsuario As Integer) As DataTable
        ' The result always has exactly one column and one row, whatever filter values are passed.
        ' Of those values, only iDelegacion is read, and only for the log entry on failure.
        Dim dTable As DataTable
        Dim dColumna As DataColumn
        Dim dFila As DataRow

        Try
            ' The table and its only column are both named Informacion.
            dTable = New DataTable("Informacion")
            ' Type.GetType("System.String") resolves to the String type, so the column holds plain
            ' text.
            dColumna = New DataColumn("Informacion", Type.GetType("System.String"))
            dTable.Columns.Add(dColumna)

            ' NewRow creates a row with the table's schema that stays detached until Rows.Add
            ' attaches it below.
            dFila = dTable.NewRow
            ' The text comes from ResourcesPool under the key TextNoMostradoPorGranVolumen. An
            ' exception thrown by the lookup is logged and rethrown as LogSavedException.
            dFila("Informacion") = ResourcesPool.GetString("TextNoMostradoPorGranVolumen")

            dTable.Rows.Add(dFila)
        Catch tfe As LogSavedException
            Throw tfe
        Catch ex As Exception
            ' This is the only log call in the class that passes more than the exception. It adds
            ' iDelegacion.Value converted to a String by CStr.
            LogClient.SaveErrorInRemoteLogFile(ex, CStr(iDelegacion.Value))
            Throw New LogSavedException()
        End Try

        ' Reached only when no exception occurred, because both Catch branches throw, so dTable is
        ' always assigned at this point.
        Return dTable
    End Function

#End Region ' Colas

#End Region ' Métodos públicos
End Class
