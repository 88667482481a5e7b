' Finds documents that match a fixed set of conditions and resends an email notice for each one,
' choosing the notice series from what was already sent. One query joins a linked-server concept
' table, its backup copy and the local document and state tables. The per-document loop then looks
' up each row's avisable object. It asks GestorAvisos how many emails of each series went to the
' destination entity and regenerates the first series with a count of exactly one. Each outcome is
' written to the remote log. Two enums record zero-based column positions for notice and
' notice-history layouts.
Imports SolteVan.EvlaRex.Constantes.NombresFicheros
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Resources.Client.Resources
Imports Generic.NamedColums
Imports Generic.NamedColums.Table
Imports arqCollegeService
Imports SolteVan.EvlaRex.Calculos.Caja
Imports SolteVan.EvlaRex.Constantes
Imports SolteVan.EvlaRex.InformesEImpresion.CartasBancos
Imports SolteVan.ComponentesDeServidor.Anotaciones
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class FormAvisosManualesCode

#Region "Eventos y tipos"
    Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "Procedimientos privados"
    ''' <summary>
    ''' A failure on one row is logged with its message and the loop moves on. Failures outside the
    ''' loop are handled by the outer Catch blocks.
    ''' </summary>
    Friend Sub GenerarPreparadoPararetirarnotificacion()
        Dim objGestor As New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
        Try
            Dim _modificador As String = "rea"
            Dim comSql As System.Data.IDbCommand
            Dim fila As DataRow
            Dim dsNotificaciones As New DataSet
            Dim query As String

            ' Both Importe IVA columns are selected, and the aliases here are the names the loop
            ' reads from each row.
            query = " SELECT    distinct c.[ID Colegiado],c.[Importe IVA],b.[Importe IVA], c.[Expediente Codigo] as Expediente_Codigo,c.[ID Expediente] as Id_Expediente,c.[ID documento] as Id_documento,c.[Id Entidad Destino] as Id_Entidad_Destino "
            query += " FROM         sqlnavcoag.DYNAMICSNAV.dbo.[TORTAFEN$TORTAFEN File Concept] as c, estados_documentos, documentos, sqlnavcoag.DYNAMICSNAV.dbo.[TORTAFEN$Backup TORTAFEN File Concept] as b"
            ' The *= operator is a legacy left outer join on Numero. The later c.[Importe
            ' IVA]<>b.[Importe IVA] test still drops rows with no backup match, because comparing
            ' with NULL is never true.
            query += "      WHERE(c.Numero *= b.Numero)"
            ' Keeps only rows whose stored Importe IVA equals Importe times the factor, rounded to
            ' decimal(15,2). For example, Importe 100 gives 21.00, so only a stored 21.00 passes.
            query += " and convert(decimal(15,2),c.Importe * 0.21) = c.[Importe IVA]"
            query += " and c.[Id Expediente]=documentos.Id_Expediente"
            query += " and c.[Id Documento]=documentos.Id_Documento"
            query += " and estados_documentos.id_objeto_unico_workflow=documentos.id_objeto_unico_workflow"
            query += " and id_estado_documento=18"
            ' The LIKE pattern matches any user name that contains the substring anywhere.
            query += " and c.[Ultima Modificacion Usuario] like '%rea%' and (DATEPART(yy, c.[Fecha Concepto]) = 2013)  "
            query += " and estados_documentos.ultima_modificacion_fecha<='08/01/2013 11:30:00'"
            query += " and c.[Estatus Concepto]='A' and c.Facturado=0"
            query += " and c.[Fecha Concepto]>'07/01/2013'"
            query += " and c.[Importe IVA]<>b.[Importe IVA]"
            query += " order by c.[ID Expediente] ,c.[ID documento]"

            comSql = Database.Item("DBCentral").NewCommand(query)
            ' The rows land in a table named documentos in a new DataSet, which is why the loop
            ' can read Tables(0).
            Database.Item("DBCentral").GetDataSetFromQuery(comSql, dsNotificaciones, "documentos")

            objGestor = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
            Dim objGestorAvisos As New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
            Dim objDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            objGestorAvisos = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos

            For Each fila In dsNotificaciones.Tables(0).Rows
                Dim iObjetoUnico As Integer
                ' Runs one scalar query per row to get id_objeto_unico_avisable for that
                ' expediente and document pair. DataRow lookup falls back to case-insensitive
                ' matching, so id_expediente finds the Id_Expediente alias.
                iObjetoUnico = Database.Item("DBCentral").GetScalarFromQuery(Database.Item("DBCentral").NewCommand("select id_objeto_unico_avisable from documentos where id_expediente=" & CInt(fila.Item("id_expediente")) & " And id_documento=" & CInt(fila.Item("id_documento")) & ""))
                Try
                    ' Regenerates a series only when exactly one email of it was sent. If both
                    ' series have a count of one, only this first branch runs. Counts of zero or
                    ' more than one for both series fall through to the "non había aviso" log.
                    If objGestor.iCountAvisosEnviadosEntidadObjetoAvisable(iObjetoUnico, fila.Item("Id_Entidad_Destino"), ETipoSerie.PrevioVisadoDesdeEntidad, ETipoCanal.CorreoElectronico) = 1 Then
                        objGestor.GeneraAvisoCanal(fila.Item("Id_Entidad_Destino"), fila.Item("Id_Expediente"), fila.Item("Id_documento"), ETipoCanal.CorreoElectronico, ETipoFormatoAviso.PorDefecto, ETipoSerie.PrevioVisadoDesdeEntidad, 20, EstadoDeUsuario.UsuarioConectado)
                        LogClient.SaveErrorInRemoteLogFile("reaxuste de preparado para retirar " & fila.Item("Expediente_Codigo"), fila.Item("Id_documento"))
                    ElseIf objGestor.iCountAvisosEnviadosEntidadObjetoAvisable(iObjetoUnico, fila.Item("Id_Entidad_Destino"), ETipoSerie.ActualizacionEstadoEntidadManual, ETipoCanal.CorreoElectronico) = 1 Then
                        objGestor.GeneraAvisoCanal(fila.Item("Id_Entidad_Destino"), fila.Item("Id_Expediente"), fila.Item("Id_documento"), ETipoCanal.CorreoElectronico, ETipoFormatoAviso.PorDefecto, ETipoSerie.ActualizacionEstadoEntidadManual, 19, EstadoDeUsuario.UsuarioConectado)
                        LogClient.SaveErrorInRemoteLogFile("reaxuste de notificacion de visado " & fila.Item("Expediente_Codigo"), fila.Item("Id_documento"))
                    Else
                        LogClient.SaveErrorInRemoteLogFile("non había aviso " & fila.Item("Expediente_Codigo"), fila.Item("Id_documento"))
                    End If
                Catch ex As Exception
                    ' Logging here lets the next row still be processed.
                    LogClient.SaveErrorInRemoteLogFile("reaxuste de " & fila.Item("Expediente_Codigo"), fila.Item("Id_documento"), ex.Message)
                End Try
            Next
        Catch ex As BusinessException
            ' Business and already-logged exceptions go up to the caller without being logged
            ' again.
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other error is logged once and replaced by LogSavedException, so callers know it
            ' is already recorded.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not (objGestor Is Nothing) Then objGestor = Nothing
        End Try
    End Sub

#Region "enumerados"

    ''' <summary>
    ''' Zero-based positions of notice columns, so Columnas.mensaje is 4.
    ''' </summary>
    Private Enum Columnas
        Id_aviso = 0
        id_expediente = 1
        id_documento = 2
        fecha_generacion = 3
        mensaje = 4
        canal = 5
        destinatario = 6
        serie = 7
        id_entidad = 8
        Espera = 9
        id_tipo_canal = 10
        adjuntos = 11
    End Enum

    ''' <summary>
    ''' The history layout adds usuario, fecha_aviso, acuse_recibo and Estado_Acuse. Here
    ''' id_tipo_canal sits at 8 and id_entidad at 10, so Columnas values cannot index this layout.
    ''' </summary>
    Private Enum ColumnasHisto
        Id_aviso = 0
        id_expediente = 1
        id_documento = 2
        fecha_generacion = 3
        mensaje = 4
        canal = 5
        destinatario = 6
        serie = 7
        id_tipo_canal = 8
        usuario = 9
        id_entidad = 10
        fecha_aviso = 11
        adjuntos = 12
        acuse_recibo = 13
        Estado_Acuse = 14
    End Enum

#End Region

#End Region


End Class
