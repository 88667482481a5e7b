#Region "Imports"

'Framework
Imports System.Web

'Excel
Imports System.Data.OleDb


'BDs
Imports System.Data.SqlClient
Imports Generic.Databases


'Logs
Imports Generic.Log
Imports Generic.Log.Server

'Comunicación con el Exterior (Pagos y otras Plataformas)
Imports SolteVan.ComponentesDeServidor.GestionEconomica

'PDFs
Imports iTextSharp.text
Imports iTextSharp.text.xml
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports ZipForge


'Seguridad
Imports System.Security
Imports SolteVan.ComponentesDeServidor.Seguridad.Identificacion
Imports SolteVan.ComponentesDeServidor.Seguridad.Permisos

'Resources
Imports Generic.Resources

'Reports
Imports Generic.Reports

'Utils
Imports Generic.ServiceComponents
Imports System.Web.Services

'Workflow
Imports Generic.WorkFlow.WfBase
Imports Generic.WorkFlow.Server.InstanceManager
#End Region


Partial Public Class Documento

    Inherits MarshalByRefObject
    Implements IAvisable

#Region "WebCe ActualizarEncargante"

    ''' <summary>
    ''' Sets the encargante of a document and keeps its entity records in step: the current
    ''' entity, the copy in the work, the copies of the other colegiados and the colegio copy,
    ''' all in one transaction. iIdEntidadPropietario is the owner, and its colegiado id goes
    ''' into the cause text.
    ''' </summary>
    Private Function WebCeActualizarPromotorEnDocumento(ByVal dbtransGlobal As IDbTransaction, _
                    ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, ByVal iIdEntidadEncarganteEnTrabajo As Int32, ByVal dtPorcentaje As Single, _
                    ByVal sNif As String, ByVal iTipoEntidad As ComponentesDeServidor.Constantes.TiposEntidades, ByVal sNombre As String, _
                    ByVal sApellido1 As String, ByVal sApellido2 As String, ByVal iTipoOrganismo As ComponentesDeServidor.Constantes.TiposOrganismos, ByVal sObservaciones As String, _
                    ByVal dTableInfoContacto As DataTable, ByVal sMail As String, ByVal sTelefono As String, _
                    ByVal bPorcentajeEquitativo As Boolean, ByVal sNifRepresentado As String, _
                    ByVal dtColegiados As DataTable, _
                    ByVal iIdEntidadPropietario As Integer, _
                    ByVal sUsuario As String) As Int32

        Dim ent As New Entidad
        Dim doc As New Documento
        Dim dbtrLocal As IDbTransaction
        Dim dbConnLocal As IDbConnection
        Dim iIdEntidadPropietarioEnTrabajo As Int32
        Dim exp As New Expediente
        Dim Arquitecto As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim sSerieYCodTrabajoEncargante As String
        Dim sCausa As String
        Dim iIdColegiado As Integer
        Dim sCodigo As String
        Dim dsDocumentosCreados As DataSet
        Dim drFila As DataRow

        Try

            sCodigo = exp.DameExpedienteCodigo(iIdExpediente)
            ' Without a code, the expediente id is used instead, so the reference text always
            ' has a value before the comma. Example: expediente 1520, document 7 gives
            ' "1520,7".
            If sCodigo = "" Then sCodigo = iIdExpediente.ToString
            sSerieYCodTrabajoEncargante = sCodigo & "," & iIdDocumento.ToString

            ' The cause text names the owner's colegiado, not sUsuario.
            iIdColegiado = Arquitecto.GetIdColegiadoFromIdEntidad(iIdEntidadPropietario)
            sCausa = "Usuario Col." & iIdColegiado.ToString


            'Creamos o obtenemos la transacción válida sobre la que estemos trabajando y la conexión.
            If dbtransGlobal Is Nothing Then
                ' A transaction opened here is owned here: it is committed, rolled back and
                ' closed in this method. With a caller's transaction none of that happens
                ' here, and the caller decides.
                dbtrLocal = Database.Item("DBCentral").OpenTransaction()
            Else
                dbtrLocal = dbtransGlobal
            End If
            dbConnLocal = dbtrLocal.Connection

            'Obtiene el id_entidad_actual realcionado con este nif y id_entidad_propietario (si existe, -1 en caso contrario).
            'Luego debe crear o actualizar su entidad actual y crear o actualizar su entidad actual en trabajos abiertos  (o la que le corresponda).
            iIdEntidadPropietarioEnTrabajo = ent.WebCeGetIdEntidadActualDeEntidad(dbtrLocal, -1, iIdEntidadPropietario, sNif)

            ' The returned id replaces the parameter, and every later step uses it.
            iIdEntidadEncarganteEnTrabajo = ent.WebCeActualizaEntidadActualYCreaoActualizaCopia(dbtrLocal, True, _
                    iIdEntidadPropietarioEnTrabajo, iIdEntidadEncarganteEnTrabajo, _
                    iTipoEntidad, sNif, sNombre, sApellido1, sApellido2, _
                    ComponentesDeServidor.Constantes.TiposOrganismos.GrupoPromotorSinADefinir, sObservaciones, dTableInfoContacto, _
                    ComponentesDeServidor.Constantes.TiposProfesionales.SinCualificar, "", _
                    iIdEntidadPropietario, sUsuario, sSerieYCodTrabajoEncargante, sCausa & " " & _
                    "Asigna promotor con nif " & sNif & " en trabajo a " & "Col." & iIdColegiado.ToString & " con id_entidad " & iIdEntidadPropietario.ToString())

            'Actualiza información de contacto de la entidad encargante en curso a su valor actual.
            Me.IncluirInformacionEntidadEncarganteEnDocumento(dbtrLocal, _
                        iIdExpediente, iIdDocumento, iIdEntidadEncarganteEnTrabajo, _
                        sNif, sNombre, sApellido1, sApellido2, dTableInfoContacto, sUsuario)

            'En esta copia se sobreentiende que se actualiza sin el colegio.
            ent.WebCeCrearOActualizarEntidadActualAOtrosColegiadosEnTrabajo(dbtrLocal, True, _
                    iIdEntidadPropietarioEnTrabajo, iIdEntidadEncarganteEnTrabajo, _
                    sNif, iTipoEntidad, sNombre, sApellido1, sApellido2, _
                    iTipoOrganismo, sObservaciones, dTableInfoContacto, _
                    ComponentesDeServidor.Constantes.TiposProfesionales.SinCualificar, "", dtColegiados, iIdEntidadPropietario, "sa", _
                     sSerieYCodTrabajoEncargante, sCausa)

            Me.ActualizarEncarganteDeDocumento(dbtrLocal, iIdExpediente, iIdDocumento, iIdEntidadEncarganteEnTrabajo, dtPorcentaje, sUsuario, "", "", "", "", Nothing)
            'Actualiza el porcentaje equitativo de los colaboradores acsociados al documento y que tengan este profesional en cuestión.
            If bPorcentajeEquitativo = True Then
                doc = New Documento
                doc.ActualizaPorcentajeEquitativoEncargantes(dbtrLocal, iIdExpediente, iIdDocumento, sUsuario)
            End If
            ' For title 219 the same encargante, share and contact data are also carried to
            ' the documents created from it.
            Select Case doc.iDameIdTituloDocumento(dbtrLocal, iIdExpediente, iIdDocumento)
                Case 219 'Encomienda
                    dsDocumentosCreados = DameDocumentosCreadosAPartirEncomenda(dbtrLocal, iIdExpediente, iIdDocumento)
                    For Each drFila In dsDocumentosCreados.Tables(0).Rows
                        ' Only documents with no fecha_visado and whose titulo_complementario
                        ' does not contain "[Anulado]" get the new encargante. The rest keep
                        ' theirs. A null title turns into an empty string and passes the
                        ' check.
                        If drFila("fecha_visado") Is DBNull.Value And _
                            drFila("titulo_complementario").ToString.IndexOf("[Anulado]") = -1 Then
                            Me.ActualizarEncarganteDeDocumento(dbtrLocal, iIdExpediente, CInt(drFila("id_documento")), iIdEntidadEncarganteEnTrabajo, dtPorcentaje, sUsuario, "", "", "", "", Nothing)
                            Me.IncluirInformacionEntidadEncarganteEnDocumento(dbtrLocal, _
                                        iIdExpediente, CInt(drFila("id_documento")), iIdEntidadEncarganteEnTrabajo, _
                                        sNif, sNombre, sApellido1, sApellido2, dTableInfoContacto, sUsuario)
                            'Actualiza el porcentaje equitativo de los colaboradores acsociados al documento y que tengan este profesional en cuestión.
                            If bPorcentajeEquitativo = True Then
                                doc = New Documento
                                doc.ActualizaPorcentajeEquitativoEncargantes(dbtrLocal, iIdExpediente, CInt(drFila("id_documento")), sUsuario)
                            End If
                        End If
                    Next
            End Select
            ent.WebCeInsertaActualizaEntidadActualColegio(dbtrLocal, True, iIdEntidadPropietarioEnTrabajo, sNif, iTipoEntidad, _
                        sNombre, sApellido1, sApellido2, iTipoOrganismo, sObservaciones, dTableInfoContacto, iIdEntidadPropietario, sUsuario, sSerieYCodTrabajoEncargante, _
                        " Inserta-actualiza Entidad Encargante copia para TORTAFEN " & sNif)

            If dbtransGlobal Is Nothing Then dbtrLocal.Commit()
        Catch ex1 As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown without logging
            ' again.
            If dbtransGlobal Is Nothing Then dbtrLocal.Rollback()
            Throw ex1
        Catch ex As Exception
            If dbtransGlobal Is Nothing Then dbtrLocal.Rollback()
            'GLOBALITZACIÓ DEL MISSATGE DEL LOG.
            LogServer.SaveErrorInLogFile(ex)

            ' Any other failure is logged once and replaced by LogSavedException. Callers see
            ' only that type, and the details stay in the log.
            Throw New LogSavedException()
        Finally
            ' For a caller's transaction nothing is closed, and the connection stays open for
            ' the caller.
            If dbtransGlobal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtrLocal)
                Database.Item("DBCentral").CloseConnection(dbConnLocal)
            End If

        End Try
    End Function


    ''' <summary>
    ''' Same steps as the encargante update, for a professional already on the document. Here
    ''' the colegio copy is written before the document row.
    ''' </summary>
    Private Function WebCeActualizarProfesionalEnTrabajo(ByVal dbtransGlobal As IDbTransaction, _
                ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, ByVal iIdEntidadProfesionalEnTrabajo As Int32, _
                ByVal iTipoEntidad As ComponentesDeServidor.Constantes.TiposEntidades, ByVal sNif As String, ByVal sNombre As String, _
                ByVal sApellido1 As String, ByVal sApellido2 As String, ByVal sObservaciones As String, _
                ByVal dtableInfoContacto As DataTable, ByVal iTipoProfesional As ComponentesDeServidor.Constantes.TiposProfesionales, ByVal sNumeroColegiado As String, _
                ByVal iFirma As Byte, ByVal sFunciones As String, ByVal dtPorcentaje As Single, ByVal bPorcentajeEquitativo As Boolean, _
                ByVal dtColegiados As DataTable, _
                ByVal iIdEntidadPropietario As Integer, _
                ByVal sUsuario As String) As Int32

        Dim ent As New Entidad
        Dim doc As New Documento
        Dim dbtrLocal As IDbTransaction
        Dim dbConnLocal As IDbConnection
        Dim iIdEntidadPropietarioEnTrabajo As Int32
        Dim exp As New Expediente
        Dim Arquitecto As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim sSerieYCodTrabajoEncargante As String
        Dim sCausa As String
        Dim iIdColegiado As Integer
        Dim sCodigo As String
        Dim drFila As DataRow

        Try

            sCodigo = exp.DameExpedienteCodigo(iIdExpediente)
            If sCodigo = "" Then sCodigo = iIdExpediente.ToString
            sSerieYCodTrabajoEncargante = sCodigo & "," & iIdDocumento.ToString

            iIdColegiado = Arquitecto.GetIdColegiadoFromIdEntidad(iIdEntidadPropietario)
            sCausa = "Usuario Col." & iIdColegiado.ToString


            'Creamos o obtenemos la transacción válida sobre la que estemos trabajando y la conexión.
            If dbtransGlobal Is Nothing Then
                dbtrLocal = Database.Item("DBCentral").OpenTransaction()
            Else
                dbtrLocal = dbtransGlobal
            End If
            dbConnLocal = dbtrLocal.Connection

            'Obtiene el id_entidad_actual realcionado con este nif y id_entidad_propietario (si existe, -1 en caso contrario).
            'Luego debe crear o actualizar su entidad actual y crear o actualizar su entidad actual en trabajos abiertos  (o la que le corresponda).
            iIdEntidadPropietarioEnTrabajo = ent.WebCeGetIdEntidadActualDeEntidad(Nothing, -1, iIdEntidadPropietario, sNif)

            iIdEntidadProfesionalEnTrabajo = ent.WebCeActualizaEntidadActualYCreaoActualizaCopia(dbtrLocal, False, _
                    iIdEntidadPropietarioEnTrabajo, iIdEntidadProfesionalEnTrabajo, _
                    iTipoEntidad, sNif, sNombre, sApellido1, sApellido2, _
                    ComponentesDeServidor.Constantes.TiposOrganismos.GrupoPromotorSinADefinir, sObservaciones, dtableInfoContacto, _
                    iTipoProfesional, sNumeroColegiado, _
                    iIdEntidadPropietario, sUsuario, sSerieYCodTrabajoEncargante, sCausa & " " & _
                    "Asigna promotor con nif " & sNif & " en trabajo a " & "Col." & iIdColegiado.ToString & " con id_entidad " & iIdEntidadPropietario.ToString())

            'En esta copia se sobreentiende que se actualiza sin el colegio.
            ent.WebCeCrearOActualizarEntidadActualAOtrosColegiadosEnTrabajo(dbtrLocal, False, _
                    iIdEntidadPropietarioEnTrabajo, iIdEntidadProfesionalEnTrabajo, _
                    sNif, iTipoEntidad, sNombre, sApellido1, sApellido2, _
                    ComponentesDeServidor.Constantes.TiposOrganismos.GrupoPromotorSinADefinir, sObservaciones, dtableInfoContacto, _
                    iTipoProfesional, sNumeroColegiado, dtColegiados, iIdEntidadPropietario, "sa", _
                    sSerieYCodTrabajoEncargante, sCausa)

            ent.WebCeInsertaActualizaEntidadActualColegio(dbtrLocal, False, _
                iIdEntidadPropietarioEnTrabajo, sNif, iTipoEntidad, sNombre, sApellido1, sApellido2, ComponentesDeServidor.Constantes.TiposOrganismos.GrupoPromotorSinADefinir, sObservaciones, dtableInfoContacto, _
                iIdEntidadPropietario, sUsuario, sSerieYCodTrabajoEncargante, " Inserta-actualiza Entidad profesional copia para TORTAFEN " & sNif)

            Me.ActualizarProfesionalDeDocumento(dbtrLocal, iIdExpediente, iIdDocumento, iIdEntidadProfesionalEnTrabajo, dtPorcentaje, iFirma, sFunciones, sUsuario)

            'Actualiza información de contacto de la entidad profesional en curso a su valor actual.
            Me.IncluirInformacionEntidadProfesionalEnDocumento(dbtrLocal, _
                        iIdExpediente, iIdDocumento, iIdEntidadProfesionalEnTrabajo, _
                        sNif, sNombre, sApellido1, sApellido2, dtableInfoContacto, sUsuario)

            'Actualiza el porcentaje equitativo de los colaboradores acsociados al documento y que tengan este profesional en cuestión.
            If bPorcentajeEquitativo = True Then
                doc = New Documento
                doc.ActualizaPorcentajeEquitativoProfesionales(dbtrLocal, iIdExpediente, iIdDocumento, sUsuario)
            End If

            If dbtransGlobal Is Nothing Then dbtrLocal.Commit()
        Catch ex1 As LogSavedException
            If dbtransGlobal Is Nothing Then dbtrLocal.Rollback()
            Throw ex1
        Catch ex As Exception
            If dbtransGlobal Is Nothing Then dbtrLocal.Rollback()
            'GLOBALITZACIÓ DEL MISSATGE DEL LOG.
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException()
        Finally
            If dbtransGlobal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtrLocal)
                Database.Item("DBCentral").CloseConnection(dbConnLocal)
            End If

        End Try
    End Function


    ''' <summary>
    ''' Lists the open jobs of the given owner entities, together with the owners' names.
    ''' </summary>
    Private Function WebCeGetEntidadesAsociadasAEntidadActualEnTrabajosAbiertos(ByVal dbtrans As IDbTransaction, _
            ByVal iIdEntidadActual As Integer, ByVal dTableEntidadesDePropietarioAsociadasAEntidadActual As DataTable) As DataTable
        Dim ds As New DataSet
        Dim drFila As DataRow
        Dim dTableTrabajos As DataTable

        Try

            ' The list starts with the rows the query returns for -1. Each owner entity below
            ' appends its own rows.
            dTableTrabajos = Me.GetDocumentosAbiertosDeEntidadEncargante(dbtrans, -1)

            'Seguidamente para cada entidad de propietario asociada le cargaremos los documentos, y solo los añadiremos cuando no están incluidos, 
            'es decir, excluimos los que tienen fecha_consolidación=null y están asociados a esta entidad actual concreta.
            For Each drFila In dTableEntidadesDePropietarioAsociadasAEntidadActual.Rows
                ' Only entities whose fecha_consolidacion is null add their open documents.
                ' Consolidated ones add nothing.
                If Not drFila("fecha_consolidacion") Is DBNull.Value Then
                    'Este es el caso especial. Como hemos sincronizado los documentos de forma que queden colgados del id_actual no se añaden y esta forma quedan incluidos, bastaría con "añadirlos" pero 
                    'vamos a obviarlos para dejar más explícito el caso, ya que no se dará en principio nunca.         
                Else
                    Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dTableTrabajos, Me.GetDocumentosAbiertosDeEntidadEncargante(dbtrans, CType(drFila("id_entidad"), Integer)).Copy)
                End If
            Next

            'Una vez los tenemos cogemos el nombre del propietario.
            Return Me.GetEntidadesPropietariosEnTrabajos(dbtrans, dTableTrabajos)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
        End Try

    End Function

    ''' <summary>
    ''' Returns the open documents where iIdEntidad is the encargante, as the table "Trabajos".
    ''' </summary>
    Private Function GetDocumentosAbiertosDeEntidadEncargante(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer) As DataTable

        Dim ds As New DataSet
        Dim dbcmdSelect As IDbCommand

        Try

            dbcmdSelect = Consultas.dbCmdSelectDocumentosAbiertosDeEntidadEncargante(iIdEntidad)
            ' The select runs inside the caller's transaction when one is given.
            dbcmdSelect.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, ds, "Trabajos")

            'Retornamos la caja de resultados.
            Return ds.Tables("Trabajos")

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
        End Try

    End Function


    ''' <summary>
    ''' Returns the owners of the given jobs, as the table "Entidades".
    ''' </summary>
    Private Function GetEntidadesPropietariosEnTrabajos(ByVal dbtrans As IDbTransaction, ByVal dTableTrabajos As DataTable) As DataTable

        Dim ds As New DataSet
        Dim dbcmdSelect As IDbCommand

        Try

            dbcmdSelect = Consultas.dbCmdSelectEntidadesPropietariosEnTrabajos(dTableTrabajos)
            dbcmdSelect.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, ds, "Entidades")

            'Retornamos la caja de resultados.
            Return ds.Tables("Entidades")

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
        End Try

    End Function

    ''' <summary>
    ''' Adds a professional to a document. The entity is created when none matches the NIF, and
    ''' an existing link is updated rather than inserted again.
    ''' </summary>
    Private Function WebCeDarDeAltaProfesionalEnTrabajo(ByVal dbtransGlobal As IDbTransaction, _
            ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, ByVal iIdProfesional As Int32, _
            ByVal iTipoEntidad As ComponentesDeServidor.Constantes.TiposEntidades, ByVal sNif As String, ByVal sNombre As String, _
            ByVal sApellido1 As String, ByVal sApellido2 As String, ByVal sObservaciones As String, _
            ByVal dtableInfoContacto As DataTable, ByVal iTipoProfesional As ComponentesDeServidor.Constantes.TiposProfesionales, _
            ByVal sNumColegiado As String, ByVal iFirma As Byte, ByVal sFunciones As String, ByVal dtPorcentaje As Single, _
            ByVal bPorcentajeEquitativo As Boolean, ByVal dtColegiados As DataTable, ByVal iIdEntidadPropietario As Integer, _
            ByVal sUsuario As String) As Int32

        Dim ent As New Entidad
        Dim doc As New Documento
        Dim exp As New Expediente
        Dim dbtr As IDbTransaction
        Dim dbConn As IDbConnection
        Dim iIdEntidadProfesionalMaster As Integer
        Dim iIdEntidadProfesionalEnTrabajo As Integer
        Dim drFila As DataRow
        Dim Arquitecto As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

        Try
            Dim sCodigo As String
            Dim sSerieYCodTrabajoEncargante As String
            Dim sCausa As String

            sCodigo = exp.DameExpedienteCodigo(iIdExpediente)
            If sCodigo = "" Then sCodigo = iIdExpediente.ToString
            ' Same reference as in the other methods, with ", profesional" appended. Example:
            ' "1520,7, profesional".
            sSerieYCodTrabajoEncargante = sCodigo & "," & iIdDocumento.ToString & ", profesional"

            sCausa = "Col." & Arquitecto.GetIdColegiadoFromIdEntidad(iIdEntidadPropietario)

            'Obtenemos la transacción válida sobre la que estemos trabajando y la conexión.
            'Realizamos todo el bloque con Try Catch Finally para asegurar la
            'integridad del Commit/rollback de la transacción y del cierre posterior 
            'de la conexión en caso de transacción nueva.
            If dbtransGlobal Is Nothing Then
                dbtr = Database.Item("DBCentral").OpenTransaction()
            Else
                dbtr = dbtransGlobal
            End If
            dbConn = dbtr.Connection


            'Obtenemos el id de entidad en la master.si es próximamente a darse de alta.
            If iIdProfesional = -1 Then
                iIdEntidadProfesionalMaster = -1
                iIdEntidadProfesionalEnTrabajo = ent.WebCeGetIdEntidadActualDeEntidad(dbtr, _
                        -1, iIdEntidadPropietario, sNif)

                'Si era nuevo hay que crear entidad master y copia igual.
                'sNif es NIF o PASAPORTE indistintamente. Realmente no se usa NIF mucho porque se ve que tiene varios valores.
                'Añadimos valores por defecto  para los últimos parámetros.
                If iIdEntidadProfesionalEnTrabajo = -1 Then
                    iIdEntidadProfesionalMaster = ent.WebCeInsertaEntidadActualYCopia(dbtr, False, iIdEntidadProfesionalEnTrabajo, _
                        sNif, iTipoEntidad, sNombre, sApellido1, sApellido2, ComponentesDeServidor.Constantes.TiposOrganismos.GrupoPromotorSinADefinir, sObservaciones, dtableInfoContacto, _
                        iTipoProfesional, sNumColegiado, iIdEntidadPropietario, sUsuario, sSerieYCodTrabajoEncargante, sCausa)
                Else
                    'Indicamos el id_entidad_profesional a asociar al documento.
                    iIdProfesional = iIdEntidadProfesionalEnTrabajo
                End If
            End If

            'Obtenemos el id de entidad en la copia.
            If iIdProfesional > 0 Then
                iIdEntidadProfesionalEnTrabajo = iIdProfesional

                ' The id in the work goes in as the current entity and -1 as the copy. The
                ' result is the master id used for the link.
                iIdEntidadProfesionalMaster = ent.WebCeActualizaEntidadActualYCreaoActualizaCopia(dbtr, False, iIdEntidadProfesionalEnTrabajo, _
                    -1, iTipoEntidad, sNif, sNombre, sApellido1, sApellido2, ComponentesDeServidor.Constantes.TiposOrganismos.GrupoPromotorSinADefinir, sObservaciones, dtableInfoContacto, _
                    iTipoProfesional, sNumColegiado, iIdEntidadPropietario, sUsuario, sSerieYCodTrabajoEncargante, _
                    sCausa & " Inserta Entidad Profesional copia con nif " & sNif & " para trabajo a partir de entidad actual existente  " & iIdEntidadProfesionalEnTrabajo.ToString() & ".")
            End If

            'En esta copia se sobreentiende que se actualiza sin el colegio.
            ent.WebCeCrearOActualizarEntidadActualAOtrosColegiadosEnTrabajo(dbtr, False, iIdEntidadProfesionalEnTrabajo, _
                    iIdEntidadProfesionalMaster, sNif, iTipoEntidad, sNombre, sApellido1, sApellido2, _
                    ComponentesDeServidor.Constantes.TiposOrganismos.GrupoPromotorSinADefinir, sObservaciones, dtableInfoContacto, _
                    iTipoProfesional, sNumColegiado, dtColegiados, iIdEntidadPropietario, "sa", _
                    sSerieYCodTrabajoEncargante, sCausa)


            ' The colegio copy is keyed by the master id, not by the id in the work.
            ent.WebCeInsertaActualizaEntidadActualColegio(dbtr, False, iIdEntidadProfesionalMaster, sNif, iTipoEntidad, sNombre, sApellido1, sApellido2, ComponentesDeServidor.Constantes.TiposOrganismos.GrupoPromotorSinADefinir, sObservaciones, dtableInfoContacto, _
                iIdEntidadPropietario, sUsuario, sSerieYCodTrabajoEncargante, " Inserta-actualiza Entidad profesional copia para TORTAFEN " & sNif)

            ' The document link and its contact data are written only for a positive master
            ' id. The equal share step below runs either way.
            If iIdEntidadProfesionalMaster > 0 Then

                'Ahora actualizamos o insertamos la relación del profesional con el documento.
                'Realmente debemos actualizarla porque no es posible el insert, 
                'Podría producirse el caso de que el usuario la cree, luego la quite y vuelva a darle al botón "copiar anterior" y vuelva a aparecer.
                'En cualquier caso si existe, al autentificar se han machacado ya sus valores con los de la autentificación, con lo que solo hay que dejar que de los valores
                'existentes y el resto pasarle los valores de la capa web
                If Not doc.ActualizarProfesionalDeDocumento(dbtr, iIdExpediente, iIdDocumento, iIdEntidadProfesionalMaster, dtPorcentaje, 1, sFunciones, sUsuario) Then
                    doc.InsertarProfesionalDeDocumento(dbtr, iIdExpediente, iIdDocumento, iIdEntidadProfesionalMaster, iTipoProfesional, dtPorcentaje, iFirma, sFunciones, sUsuario)
                End If

                'Actualiza información de contacto de la entidad profesional en curso a su valor actual.
                Me.IncluirInformacionEntidadProfesionalEnDocumento(dbtr, _
                            iIdExpediente, iIdDocumento, iIdEntidadProfesionalMaster, _
                            sNif, sNombre, sApellido1, sApellido2, dtableInfoContacto, sUsuario)
            End If

            'Si así se requiere actualizamos, si ya existe, claro está, el porcentaje equitativo de los 
            'colaboradores acsociados al documento y que tengan este profesional en cuestión, lue´go habrá que actualizar a todos 
            'los restantes a un 0% que no está mal.
            If bPorcentajeEquitativo = True Then
                doc = New Documento
                ' This runs even when no link was written above.
                doc.ActualizaPorcentajeEquitativoProfesionales(dbtr, iIdExpediente, iIdDocumento, sUsuario)
            End If

            If dbtransGlobal Is Nothing Then dbtr.Commit()

        Catch ex1 As LogSavedException
            If dbtransGlobal Is Nothing Then dbtr.Rollback()
            Throw ex1
        Catch ex As Exception
            If dbtransGlobal Is Nothing Then dbtr.Rollback()
            'GLOBALITZACIÓ DEL MISSATGE DEL LOG.
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException()
        Finally
            If dbtransGlobal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtr)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try
    End Function

    'Añade el campo estado al dataTable y lo instancia al estado que le corresponde. 
    'Ha sido tomada e la Web de Interviews para Trabajos.
    Friend Sub WebCeMapearEstadosTrabajo(ByRef dTableTrabajos As DataTable, ByVal iIdioma As Byte)
        Dim drFila As DataRow
        Dim tTiposTipos As New TablasTipos
        Dim ds As New DataSet
        Dim tiposEstadosExpedientes As DataTable

        Try

            'Le añadimos el estado.
            If Not dTableTrabajos.Columns.Contains("estado") Then
                dTableTrabajos.Columns.Add("Estado")
            End If
            ' An Estado column that came with the table may be read-only, and it is written
            ' below.
            dTableTrabajos.Columns("Estado").ReadOnly = False
            ' The table must not already have an Id_Estado column, or Add throws. Calling this
            ' twice on the same table therefore fails. Column names here match without regard
            ' to case.
            dTableTrabajos.Columns.Add("Id_Estado", Type.GetType("System.Int16"))
            ' Any text written to Estado is limited to 250 characters.
            dTableTrabajos.Columns("Estado").MaxLength = "250"
            'Ahora le ponemos el estado, para ello hacemos que coincidan los vistos por el propietario con los vistos por la
            'entidad master id_estado_interno=id_estado (por ahora).
            ds = tTiposTipos.GetTablaTiposEspecial("Tipos_Estados_Trabajos", iIdioma)
            ' The mapping relies on the numeric order of EstadosDocumento. Below EnTramite
            ' gives 0. EnTramite or PendienteAprobadoTecnico gives 1.
            ' PendienteModificacionTecnica gives 2. Tramitado and above gives 3, refined to 4
            ' or 5. Internal states that match none of these leave id_estado as DBNull and get
            ' no text.
            For Each drFila In dTableTrabajos.Rows
                If drFila("Id_Estado_interno") Is DBNull.Value Then
                    ' A row with no internal state is shown as state 0.
                    drFila("id_estado") = 0
                Else

                    If drFila("Id_Estado_interno") < Constantes.EstadosDocumento.EnTramite Then drFila("id_estado") = 0
                    If drFila("Id_Estado_interno") = Constantes.EstadosDocumento.EnTramite _
                    Or drFila("Id_Estado_interno") = Constantes.EstadosDocumento.PendienteAprobadoTecnico Then drFila("id_estado") = 1
                    If drFila("Id_Estado_interno") = Constantes.EstadosDocumento.PendienteModificacionTecnica Then drFila("id_estado") = 2
                    ' 3 is set first and then overwritten, so the two checks below must stay
                    ' after it.
                    If drFila("Id_Estado_interno") >= Constantes.EstadosDocumento.Tramitado Then
                        drFila("id_estado") = 3
                        If drFila("Id_Estado_interno") = Constantes.EstadosDocumento.PreparadoParaRetirar Then drFila("id_estado") = 4
                        If drFila("Id_Estado_interno") = Constantes.EstadosDocumento.Retirado Then drFila("id_estado") = 5
                    End If
                End If

                If Not drFila("id_estado") Is DBNull.Value Then
                    ' When no type row matches, Estado stays unset for that row.
                    If ds.Tables("Tipos_Estados_Trabajos").Select("id_estado=" & drFila("id_estado")).Length > 0 Then
                        drFila("Estado") = ds.Tables("Tipos_Estados_Trabajos").Select("id_estado=" & drFila("id_estado"))(0)("estado")
                        ' And evaluates both sides, so every row that reaches here needs an
                        ' en_revision column. Code 11 is set after the lookup. Its text is
                        ' fixed here rather than read from the language table, so it does not
                        ' follow iIdioma.
                        If drFila("id_estado") = 1 And (drFila("en_revision") IsNot DBNull.Value _
                             AndAlso drFila("en_revision") = 1) Then
                            drFila("id_estado") = 11
                            drFila("Estado") = "En trámite"
                        End If
                    End If
                End If

            Next
            ' Marks the filled columns as unchanged, so they are not taken as pending edits.
            dTableTrabajos.AcceptChanges()

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            'GLOBALITZACIÓ DEL MISSATGE DEL LOG.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub
#End Region


End Class
