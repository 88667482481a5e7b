' These methods run checks before an operation on a work item (trabajo) inside a file
' (expediente). Each one reads a stored field or state. When that value blocks the operation, it
' adds an Error row to the caller's message table and sets the shared ByRef flag to True. No
' method ever sets the flag back to False, so a caller can run several checks one after another
' and read one combined result at the end. Unexpected exceptions are logged and replaced by
' LogSavedException, and an incoming LogSavedException is rethrown unchanged.
Imports Generic
Imports System.Security.Cryptography
Imports ZipForge
Imports System.Data.SqlClient
Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports Generic.Resources.ResourcesPool
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Métodos de comprobaciones"

    ''' <summary>
    ''' Blocks the operation when the work already has a visado date. Any non-Nothing value returned
    ''' for Fecha_Visado counts as a date, so an empty field passes and any stored date fails.
    ''' </summary>
    Friend Sub WebCeComprobacionesTrabajoTramitado(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer)
        Try
            If DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Fecha_Visado") IsNot Nothing Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextTrabajoTramitado", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            ' LogSavedException means the error is already in the log, so it passes straight up
            ' without being logged a second time.
            Throw ex
        Catch ex As Exception
            ' The exception text is first added to the message table so the caller can show it.
            ' The original exception is then logged and swapped for LogSavedException, so callers
            ' only ever see that type.
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    Friend Sub WebCeComprobacionesTrabajoPreparadoParaRetirar(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer)
        Try
            ' This method adds no message of its own. A failed ComprobarEstados call only sets the
            ' flag, and any text the user sees has to come from ComprobarEstados itself.
            If Not ComprobarEstados(iIdExpediente, iIdTrabajo, Constantes.EstadosDocumento.PreparadoParaRetirar) Then
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    Friend Sub WebCeComprobacionesTrabajoEnTramitacion(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer)
        Try
            ' A stored enviocompleto of 1 means the work has been delivered and blocks the
            ' operation. For example, 0 passes and 1 adds the "TextTrabajoEnTramitacionEntregado"
            ' error.
            If DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "enviocompleto") = 1 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextTrabajoEnTramitacionEntregado", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Friend Sub WebCeComprobacionesTrabajoPresentadoEnExpediente(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer)
        Try
            ' This check works at file level and takes no trabajo id. It passes Nothing as the
            ' first argument and asks whether any work in the file has been presented.
            If WebCeComprobarHayTrabajosPresentadosEnExpediente(Nothing, iIdExpediente) Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextTrabajoEnTramitacion", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    Friend Sub WebCeComprobacionesTrabajoPresentado(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer)
        Try
            ' This is the same enviocompleto = 1 test as WebCeComprobacionesTrabajoEnTramitacion,
            ' but it reports the "TextTrabajoEnTramitacion" resource instead.
            If DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "enviocompleto") = 1 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextTrabajoEnTramitacion", iIdioma))
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    Friend Sub WebCeComprobacionesTrabajoEnRevision(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer)
        Try
            ' An en_revision value of 1 blocks the operation. The message is the localized
            ' "TextTrabajo" text followed by a fixed Spanish suffix, so only the first part
            ' changes with iIdioma.
            If DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "en_revision") = 1 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextTrabajo", iIdioma) & " en revisión")
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Friend Sub WebCeComprobacionesTrabajoAbierto(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer)
        Try
            ' This is the reverse of the delivered test: enviocompleto = 0 blocks here. It reuses
            ' the same "en revisión" message text as WebCeComprobacionesTrabajoEnRevision.
            If DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "enviocompleto") = 0 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextTrabajo", iIdioma) & " en revisión")
                bHayIncidenciasQueImpidenOperacion = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Friend Sub WebCeComprobacionesAutoRetenerTrabajo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer)
        Try

            ' The tramitado check runs first and writes into the same ByRef flag. If the flag is
            ' already True, either from the caller or from this check, both later checks are
            ' skipped.
            WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bHayIncidenciasQueImpidenOperacion, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not bHayIncidenciasQueImpidenOperacion Then
                ' The second check runs only if nothing has blocked so far. This gating means the
                ' method adds at most one message of its own. For example, a work with a visado
                ' date gets only the tramitado error, even if it is also undelivered.
                If DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "enviocompleto") = 0 Then
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, "Para abrir " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma) & " estado debe ser En Tramitación - Entregado")
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If


            If Not bHayIncidenciasQueImpidenOperacion Then
                ' The last check runs only for work that has no visado date and is delivered
                ' (enviocompleto not 0). If that work is under revision (en_revision = 1),
                ' self-retention is refused with "TextMensajeAutoRetencionNoPosible".
                If DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "en_revision") = 1 Then
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextMensajeAutoRetencionNoPosible", iIdioma))
                    bHayIncidenciasQueImpidenOperacion = True
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Every promoter row is checked, with no early exit. Only rows whose id_entidad is -1 are
    ''' treated as not yet linked to an entity. Each of those is looked up by NIF under the owner
    ''' entity, and each match adds its own error. So two new rows whose NIFs both already exist
    ''' give two messages.
    ''' </summary>
    Friend Sub WebCeComprobacionesExistePromotor(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer, dTablePromotores As DataTable)
        Dim oEntidad As New Entidad
        Dim promotor As DataRow

        Try
            For Each promotor In dTablePromotores.Rows
                If promotor("id_entidad") = -1 Then
                    If oEntidad.ExisteEntidadPropietario(Nothing, promotor("nif"), iIdEntidadPropietario) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextYaExiste", iIdioma) & "un promotor con nif " & promotor("nif"))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unlike the state checks, this handler writes nothing to the message table. The
            ' detail goes only to the log file before LogSavedException is thrown.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The Finally block runs on every path, including both rethrows, so the Entidad
            ' reference is always dropped.
            oEntidad = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' This mirrors WebCeComprobacionesExistePromotor for professionals. Rows are treated as new
    ''' when id_profesional is -1, and each existing NIF under the owner entity adds its own error.
    ''' </summary>
    Friend Sub WebCeComprobacionesExisteProfesional(ByRef dTableMensajesProcesado As DataTable, ByRef bHayIncidenciasQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdExpediente As Integer, iIdTrabajo As Integer, dTableProfesional As DataTable)
        Dim oEntidad As New Entidad
        Dim Profesional As DataRow

        Try
            For Each Profesional In dTableProfesional.Rows
                If Profesional("id_profesional") = -1 Then
                    If oEntidad.ExisteEntidadPropietario(Nothing, Profesional("nif"), iIdEntidadPropietario) Then
                        Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextYaExiste", iIdioma) & "un profesional con nif " & Profesional("nif"))
                        bHayIncidenciasQueImpidenOperacion = True
                    End If
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oEntidad = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds " inexistente" to the given text for any language value, so "NIF" becomes "NIF
    ''' inexistente" whether iIdioma is 2 or anything else.
    ''' </summary>
    Private Function TextoIdentificadorNoExistente(ByVal sTexto As String, ByVal iIdioma As Integer) As String
        If iIdioma = 2 Then
            sTexto &= " inexistente"
        Else
            sTexto &= " inexistente"
        End If
        Return sTexto
    End Function

#End Region

End Class
