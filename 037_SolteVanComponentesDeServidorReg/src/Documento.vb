Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Web

Imports System.Data

Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources.Server
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Reports
Imports Generic.WorkFlow

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Web.Services


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Constantes"
    Public Const KEY_DOCUMENTONUEVO_EXPEDIENTE As String = "DOCUMENTONUEVOEXPEDIENTE"
    Public Const KEY_DOCUMENTONUEVO_DATOS As String = "DOCUMENTONUEVODATOS"
    Public Const KEY_DOCUMENTONUEVO_TIPOS As String = "DOCUMENTONUEVOTIPOS"
    Public Const KEY_DOCUMENTONUEVO_TIPO_GRUPO_PRINCIPAL As String = "DOCUMENTONUEVOTIPOGRUPOPRINCIPAL"
    Public Const KEY_DOCUMENTONUEVO_TIPO_GRUPO_TEMATICO As String = "DOCUMENTONUEVOTIPOGRUPOTEMATICO"
    Public Const KEY_DOCUMENTONUEVO_TIPO_TRAMITE_MUNICIPAL As String = "DOCUMENTONUEVOTIPOTRAMITEMUNICIPAL"
    Public Const KEY_DOCUMENTONUEVO_ID_TIPO_GRUPO_TEMATICO As String = "DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"
    Public Const KEY_DOCUMENTONUEVO_ID_TIPO_TRAMITE_MUNICIPAL As String = "DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"
    Public Const KEY_DOCUMENTONUEVO_ID_TIPO_FASE As String = "DOCUMENTONUEVOIDTIPOFASE"
    Public Const KEY_DOCUMENTONUEVO_SELECCION_DOCUMENTOS As String = "DOCUMENTOSSELECCIONADOS"
    Public Const KEY_DOCUMENTONUEVO_MODIF_DOC_VISADA As String = "DOCUMENTONUEVOMODIFDOCVISADA"
    Public Const KEY_DOCUMENTONUEVO_NUEVA_DOC As String = "DOCUMENTONUEVONUEVADOC"
    Public Const KEY_DOCUMENTONUEVO_AFECTAN_EDIF As String = "DOCUMENTONUEVOAFECTANEDIF"
    Public Const KEY_DOCUMENTONUEVO_NO_AFECTAN_EDIF As String = "DOCUMENTONUEVONOAFECTANEDIF"
    Public Const KEY_DOCUMENTONUEVO_DOC_ADICIONAL As String = "DOCUMENTONUEVODOCADICIONAL"
    Public Const KEY_DOCUMENTONUEVO_MODIF_SUSTANCIAL As String = "DOCUMENTONUEVOMODIFSUSTANCIAL"
    Public Const KEY_DOCUMENTONUEVO_MODIF_NO_SUSTANCIAL As String = "DOCUMENTONUEVOMODIFNOSUSTANCIAL"
    Public Const KEY_DOCUMENTONUEVO_COPIAR_COLEGIADOS As String = "DOCUMENTONUEVOCOPIARCOLEGIADOS"
    Public Const KEY_DOCUMENTONUEVO_COPIAR_ENCARGANTES As String = "DOCUMENTONUEVOCOPIARENCARGANTES"
    Public Const KEY_DOCUMENTONUEVO_COPIAR_SUPERFICIES_ULTIMAS As String = "DOCUMENTONUEVOCOPIARULTIMASUPERFICIES"
    Public Const KEY_DOCUMENTONUEVO_DOC_MODIFICAR As String = "DOCUMENTONUEVODOCMODIFICAR"
    Public Const KEY_DOCUMENTONUEVO_EXP_MODIFICAR As String = "DOCUMENTONUEVOEXPMODIFICAR"
    Public Const KEY_DOCUMENTONUEVO_PANEL_PREVIO As String = "DOCUMENTONUEVOPANELPREVIO"
    Public Const KEY_DOCUMENTONUEVO_TIPO_SUBFASE As String = "DOCUMENTONUEVOTIPOSUBFASE"
    Public Const KEY_DOCUMENTONUEVO_TIPO_DOCUMENTO_MODIFICAR As String = "DOCUMENTONUEVOTIPODOCUMENTOMODIFICAR"
    Public Const KEY_DOCUMENTONUEVO_PRIMER_DOCUMENTO As String = "DOCUMENTONUEVOPRIMERDOCUMENTO"
    Public Const KEY_DOCUMENTONUEVO_TIPO_DOCUMENTO_SELECCIONADO As String = "DOCUMENTONUEVOTIPODOCUMENTOSELECCIONADO"
    Public Const KEY_DOCUMENTONUEVO_TIPOS_DOCUMENTOS_TECNICOS_SELECCIONADOS As String = "DOCUMENTONUEVOTIPOSDOCUMENTOSTECNICOSSELECCIONADOS"
    Public Const KEY_DOCUMENTONUEVO_NUMERO_FASES_EJECUCION As String = "DOCUMENTONUEVONUMEROFASESEJECUCION"
    Public Const KEY_DOCUMENTONUEVO_VERSION As String = "DOCUMENTONUEVOVERSION"
    Public Const KEY_DOCUMENTONUEVO_TIPO_RAMA As String = "DOCUMENTONUEVOTIPORAMA"
    Public Const KEY_DOCUMENTONUEVO_TIENE_TRAZABILIDAD As String = "DOCUMENTONUEVOTIENETRAZABILIDAD"
    Public Const KEY_DOCUMENTONUEVO_ESTRUCTURAS_A_INSERTAR As String = "DOCUMENTONUEVOESTRUCTURASAINSERTAR"
    Public Const KEY_DOCUMENTONUEVO_TIPORESET As String = "DOCUMENTONUEVOTIPORESET"
    Public Const KEY_DOCUMENTO_IDTITULOACAMBIAR As String = "DOCUMENTONUEVOIDTITULOACAMBIAR"
    Public Const KEY_DOCUMENTO As String = "DOCUMENTO"
    Public Const KEY_DOCUMENTO_RAMA As String = "DOCUMENTORAMA"
    Public Const KEY_DOCUMENTO_CAMBIO_RAMA As String = "DOCUMENTOCAMBIORAMA"
    Public Const KEY_DOCUMENTO_MODO_COMUNICACION_ENCOMENDA As String = "DOCUMENTOMODOCOMUNICACIONENCOMENDA"
    Public Const KEY_DOCUMENTO_MODO_TRABAJOS_CON_COMUNICACION_ENCOMENDA_INEXISTENTE As String = "DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA"
    Public Const KEY_DOCUMENTO_ESTRUCTURA_DOCUMENTAL_NO_GUIADA As String = "DOCUMENTOESTRUCTURADOCUMENTALNOGUIADA"

    ''' <summary>
    ''' When fees exist, a stored title type equal to this value does not force a -1 result.
    ''' </summary>
    Private Const CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE As Integer = -99

#End Region

#Region "Métodos privados"

    '''<summary>
    ''' Inserta las fases asociadas al tipo de documento titulo
    ''' </summary>
    ''' <param name="dbtrans"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iIdTipoDocumentoTitulo"></param>
    ''' <param name="oAuditValues"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub InsertarFasesSegunDocumentoTitulo(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                                      ByVal iIdDocumento As Integer, ByVal iIdTipoDocumentoTitulo As Integer, _
                                                      ByVal oAuditValues() As Object)
        ' An empty group list inserts nothing and raises no error.
        Try
            ' Every reference to dSetGruposFasesDeTituloDocumento runs the query again: the
            ' count check, the loop bound (evaluated once) and two reads per row. A title with
            ' 3 groups therefore issues 8 selects.
            If dSetGruposFasesDeTituloDocumento(iIdTipoDocumentoTitulo).Tables(0).Rows.Count > 0 Then
                Dim indiceGrupos As Integer
                Dim idGrupo As Integer
                Dim idFase As Integer

                For indiceGrupos = 0 To dSetGruposFasesDeTituloDocumento(iIdTipoDocumentoTitulo).Tables(0).Rows.Count - 1
                    ' A DBNull id_grupo or id_fase fails the Integer conversion, which is
                    ' logged and surfaces as LogSavedException.
                    idGrupo = dSetGruposFasesDeTituloDocumento(iIdTipoDocumentoTitulo).Tables(0).Rows(indiceGrupos).Item("id_grupo")
                    idFase = dSetGruposFasesDeTituloDocumento(iIdTipoDocumentoTitulo).Tables(0).Rows(indiceGrupos).Item("id_fase")

                    ' Every phase of the title is stored with the same False flag and Number
                    ' 100.0, differing only in phase and group ids.
                    GuardarFaseDeDocumento(dbtrans, iIdExpediente, iIdDocumento, idFase, False, New Number(100.0), idGrupo, oAuditValues)
                Next
            End If

        Catch exLog As LogSavedException
            ' A LogSavedException is already logged, so it passes through unchanged. Any other
            ' error is logged once here and replaced by a new LogSavedException that carries
            ' no inner exception.
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "API"
    ''' <summary>
    ''' The caller owns the transaction and its commit or rollback; this only removes the
    ''' document's phase rows within it.
    ''' </summary>
    Public Sub BorrarFasesDocumento(ByRef dbTrans As IDbTransaction, _
                            ByVal iIdExpediente As Integer, _
                            ByVal iIdDocumento As Integer)
        Try

            Dim dbCmd As IDbCommand
            Dim dbCn As IDbConnection
            dbCn = dbTrans.Connection

            dbCmd = Consultas.dbCmdDeleteFasesDocumento(iIdExpediente, iIdDocumento)
            ' Binding the command to dbTrans keeps the delete inside the caller's unit of
            ' work, so a failure in the inserts that follow can undo it.
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    ''' <summary>
    '''Actualiza las fases de un documento a partir de el cambio del tipo de documento título
    ''' </summary>
    ''' <param name="dbtrans"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iIdNuevoDocumentoTitulo">Id del tipo de documento titulo al que se va actualizar el documento titulo</param>
    ''' <param name="oAuditValues"></param>
    ''' <returns>-1 si ha habido cambio de título y 0 si no lo ha habido.</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function ActualizaFasesSegunDocumentoTitulo(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, _
                                                      ByVal iIdDocumento As Integer, ByVal iIdNuevoDocumentoTitulo As Integer, _
                                                      ByVal oAuditValues() As Object) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim dSetDocumentoTitulo As New DataSet
            ' bRet starts True for any non-zero new title id; it is cleared when the new id equals
            ' the stored type, and a zero id returns 0 unless the fees branch sets it.
            Dim bRet As Boolean = iIdNuevoDocumentoTitulo <> 0
            Dim iIdTipoDocumentoTitulo As Integer


            'Obtenemos el tipo de documentoTITULO del documento que estamos editando (si lo hay)
            dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDocumentoTitulo, "DocumentoTitulo")

            If dSetDocumentoTitulo.Tables("DocumentoTitulo").Rows.Count > 0 Then
                ' A missing document row or a null stored type skips the rebuild entirely.
                If Not (dSetDocumentoTitulo.Tables("DocumentoTitulo").Rows(0).Item("id_Tipo_Documento_Titulo") Is DBNull.Value) Then
                    iIdTipoDocumentoTitulo = dSetDocumentoTitulo.Tables("DocumentoTitulo").Rows(0).Item("id_Tipo_Documento_Titulo")

                    ' When the new type equals the stored one, the phases are left untouched.
                    If iIdNuevoDocumentoTitulo <> iIdTipoDocumentoTitulo Then
                        'Recuperamos la lista de las fases incluidas en documento_Fases_edificación según los honorarios del documento
                        dbCmd = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
                        ' Fees go into a separate "Honorarios" table of the same DataSet,
                        ' alongside "DocumentoTitulo".
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDocumentoTitulo, "Honorarios")

                        ' Phases are rebuilt only while the document has no fee rows; a single
                        ' fee row keeps the current phases.
                        If dSetDocumentoTitulo.Tables("Honorarios").Rows.Count = 0 Then
                            ' Deleting first leaves only the new title's phases; both steps
                            ' run on the caller's transaction, so they commit or roll back
                            ' together.
                            BorrarFasesDocumento(dbtrans, iIdExpediente, iIdDocumento)

                            InsertarFasesSegunDocumentoTitulo(dbtrans, iIdExpediente, iIdDocumento, iIdNuevoDocumentoTitulo, oAuditValues)
                        Else
                            'Operación NO de cambio de fase por existir al menos un honorario cuyo destino puede ser debe 
                            If iIdTipoDocumentoTitulo <> CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE Then
                                bRet = True
                            End If
                        End If
                    Else
                        bRet = False
                    End If
                End If
            End If

            ' CInt(True) is -1 in Visual Basic, so the result is only ever -1 or 0. For
            ' example, new title id 5 on a document whose stored type is already 5
            ' returns 0.
            ActualizaFasesSegunDocumentoTitulo = CInt(bRet)

            Exit Function

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    'Funcion que devuelve un Dataset con las fases del documento titulo del documento
    'tablas---------------columnas
    'TituloGrupos         [id_fase]
    '                     [id_grupo]
    Private Function dSetGruposFasesDeTituloDocumento(ByVal iidTituloDocumento As Integer) As DataSet
        Try
            Dim dbSet As New DataSet
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdSelectDocumentoTituloGruposFasesEdificacion(iidTituloDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dbSet, "TituloGrupos")
            dSetGruposFasesDeTituloDocumento = dbSet

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Function
    ''' <summary>
    ''' Obtiene las fases pertenecientes al documento incluidos los grupos de fases
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns>Datatable con todas las fases pertenceinetes al documento incluidos los grupos, con el siguiente nombre de columnas:
    ''' [id_fase] Integer
    ''' [id_grupo] Integer
    ''' [es_grupo] Integer
    ''' [nombre_fase] String
    ''' [numero_fases_grupo] Integer
    ''' [descripcion] String
    ''' [orden_grupo] Integer
    ''' [orden_fase] Integer
    ''' [orden] Decimal
    ''' [id_estado_fase] Integer
    ''' [abierta] Integer
    ''' [id_estado_documento_fase] Integer
    ''' [nombre_corto_estado_documento_fase] String
    ''' [MetodoBaremacion] Integer</returns>
    ''' <remarks></remarks>
    Function dTableGetDocumentoFases(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer) As DataTable

        Try
            Dim oDs As New DataSet
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdSelectBaremacionFases(IIdExpediente, IIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, oDs, "Documentos_Fases_Edificacion")

            ' oDs is new, so Tables(0) is the table just filled.
            dTableGetDocumentoFases = oDs.Tables(0)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    Public Function dSetGetMetodosBaremacionDocumento(ByVal iidExpediente As Integer, _
                                    ByVal iIdDocumento As Integer) As DataSet
        Try
            Dim dbSet As New DataSet
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdSelectDocumentos(iidExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dbSet, "Documento")

            ' Rows(0) requires the document to exist. No row or a null title type throws and
            ' surfaces as LogSavedException.
            Dim idTipoDocumentoTitulo As Integer = dbSet.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo")

            dbCmd = Consultas.dbCmdSelectDocumentoTituloGruposFasesEdificacion(idTipoDocumentoTitulo)
            ' This is the same query that dSetGruposFasesDeTituloDocumento runs. The returned
            ' DataSet holds both "Documento" and "DocumentoMetodosBaremacion".
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dbSet, "DocumentoMetodosBaremacion")

            Return dbSet

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Comprueba si el documento ha sido visado
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">Descripcion del documento</param>
    ''' <returns>Datatable con el resultado de la comprobación:
    ''' Colunmas:
    ''' [COLUMN_0][System.Int32], [id_documento][System.Int32], [nombre_corto][System.String], 
    ''' [numero_documento_memoria][System.String], [visado][System.Boolean]</returns>
    ''' <remarks>
    ''' Función creada con el fin que desde java se pueda comprobar si un documento ha sido visado o no.
    ''' </remarks>
    Public Function ComprobarVisado(ByVal iIdExpediente As Integer, _
                                      ByVal iIdDocumento As Integer) As DataTable

        Dim dbTrans As IDbTransaction
        Dim dbCn As IDbConnection

        Try
            ' The typed Nothing selects the overload that takes an IDbTransaction first; this
            ' wrapper adds only the logging.
            ComprobarVisado = ComprobarVisado(CType(Nothing, IDbTransaction), iIdExpediente, iIdDocumento)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

#End Region

End Class
