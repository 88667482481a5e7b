Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Core
Imports System.Configuration
Imports Generic.Log.Server
Imports System.Web.HttpContext
Imports Generic.Databases.Database
Imports Generic.ServiceComponents
Imports System.Xml
Imports System.Xml.XPath
Imports Generic.WorkFlow
Imports GenLogEx = Generic.Log.LogSavedException

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable


#Region "Constantes"

    'Constantes asociadas al schema del dataset devuelto por el metodo GetInfoTrabajoProfesionalBBDD

#End Region


#Region "Datos de un expediente"

#Region "Métodos privados"


#Region "Obtencion de información en un DataSet"


    ''' <summary>
    ''' Resolves sCodigo, read according to iTipoCodigo, into a list of expediente ids of the
    ''' form "(a,b,...)". It then fills one dataset with everything needed to publish to
    ''' municipalities. On failure it sets sError to "21", "22", "23" or "26" and returns
    ''' Nothing; on success sError is "".
    ''' </summary>
    Private Function GetInfoTrabajoProfesionalBBDD(ByVal sCodigo As String, ByVal iTipoCodigo As TiposCodigos, ByRef sError As String, Optional ByVal iIdDocumentoPedido As Integer = -1) As DataSet

        Dim dataset As DataSet
        Dim dbCmd As IDbCommand = Nothing
        Dim dtrAux As DataRow
        Dim sExpedientesCodigo As String = "("
        Dim iAux As Integer
        Dim sAux As String
        Dim oTablasTipos As New TablasTipos 'se accede directamente a la BBDD central para obtener informacion que se requiere de muchas bases de datos distintas
        Dim iIdTrabajoProfesionalPrincipal As Integer
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim oDocumento As New Documento
        Dim iIdDocumentoComunicacionEncomenda As Integer
        Dim iIdTipoAutorizacionMunicipal As Integer
        Dim iIdTipoGrupoObra As Integer

        Try

            dataset = New DataSet
            sError = ""
            ' Many tables are filled from separate queries into this one dataset, and
            ' constraints stay off so the fills are not checked against each other.
            dataset.EnforceConstraints = False

            Select Case iTipoCodigo
                Case TiposCodigos.TrabajoProfesional
                    dbCmd = Consultas.dbCmdSelectTrabajoProfesional(sCodigo)
                    Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Trabajo_Profesional")
                    'Si no he obtenido ningun registro puede ser que se este pasando como codigo de trabajo profesional un codigo de expediente
                    If dataset Is Nothing OrElse dataset.Tables.Count = 0 OrElse dataset.Tables("Trabajo_profesional").Rows.Count = 0 Then
                        iAux = GetIdExpedienteCodigo(sCodigo)
                        If iAux = 0 Then
                            sError = "21"
                            Return Nothing
                        Else
                            ' The failed lookup can leave an empty Trabajo_Profesional table
                            ' in the old dataset. Starting from a new one keeps the second
                            ' fill from landing in that leftover.
                            dataset = New DataSet  'hay que volver a crear el dataset por los posibles residuos que hubiese 
                            dataset.EnforceConstraints = False
                            dbCmd = Consultas.dbCmdSelectTrabajoProfesional(iAux)
                            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Trabajo_Profesional")
                            ' Rows from this fill are read as "Trabajo_profesional" although
                            ' they were loaded as "Trabajo_Profesional". The lookup ignores
                            ' case, so both names reach the same table.
                            If dataset Is Nothing OrElse dataset.Tables.Count = 0 OrElse dataset.Tables("Trabajo_profesional").Rows.Count = 0 Then   'Si no tiene un trabajo profesional principal relacionado
                                ' With no principal trabajo profesional, the list holds only
                                ' this expediente, and its id also stands in as the principal
                                ' id.
                                sExpedientesCodigo = "(" & iAux.ToString & ")"
                                iIdTrabajoProfesionalPrincipal = iAux
                            Else
                                'Compongo la lista de expedientes que componen el trabajo profesional principal
                                dbCmd = Consultas.dbCmdSelectExpedientesTrabajoProfesional(dataset.Tables("Trabajo_Profesional").Rows(0)("Id_trabajo_Profesional"))
                                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Expedientes_Trabajo_Profesional")
                                For Each dtrAux In dataset.Tables("Expedientes_Trabajo_Profesional").Rows
                                    sExpedientesCodigo &= dtrAux(ID_EXPEDIENTE) & ","
                                    iIdTrabajoProfesionalPrincipal = CInt(dtrAux(ID_EXPEDIENTE))
                                Next
                                ' Drops the trailing comma and closes the list. For example,
                                ' expedientes 12 and 15 build "(12,15," and this yields
                                ' "(12,15)".
                                sExpedientesCodigo = sExpedientesCodigo.Substring(0, sExpedientesCodigo.LastIndexOf(",")) & ")"
                            End If
                        End If
                    Else
                        'Compongo la lista de expedientes que componen el trabajo profesional principal
                        dbCmd = Consultas.dbCmdSelectExpedientesTrabajoProfesional(dataset.Tables("Trabajo_Profesional").Rows(0)("Id_trabajo_Profesional"))
                        Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Expedientes_Trabajo_Profesional")
                        ' Reports "23" when the trabajo profesional has no expedientes.
                        If dataset.Tables("Expedientes_Trabajo_Profesional") Is Nothing OrElse dataset.Tables("Expedientes_Trabajo_Profesional").Rows.Count = 0 Then
                            sError = "23"
                            Return Nothing
                        End If
                        For Each dtrAux In dataset.Tables("Expedientes_Trabajo_Profesional").Rows
                            sExpedientesCodigo &= dtrAux(ID_EXPEDIENTE) & ","
                            ' After the loop this holds the id of the last expediente row, and
                            ' that is the value used later as the principal id.
                            iIdTrabajoProfesionalPrincipal = CInt(dtrAux(ID_EXPEDIENTE))
                        Next
                        ' The empty-table check above guarantees at least one comma here, so
                        ' LastIndexOf never returns -1 at this point.
                        sExpedientesCodigo = sExpedientesCodigo.Substring(0, sExpedientesCodigo.LastIndexOf(",")) & ")"
                    End If

                Case TiposCodigos.Expediente
                    'Se obtiene el trabajo profesional que esta contando el expediente
                    iAux = GetIdExpedienteCodigo(sCodigo)
                    ' An expediente code that does not resolve to an id reports "26".
                    If iAux = 0 Then
                        sError = "26"
                        Return Nothing
                    End If
                    'Comprobamos si este expediente pertenece a un trabajo profesional que conjuga varios expedientes
                    'Obteniendo el trabajo profesional principal
                    dbCmd = Consultas.dbCmdSelectTrabajoProfesional(iAux)
                    Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Trabajo_Profesional")
                    If dataset Is Nothing OrElse dataset.Tables.Count = 0 OrElse dataset.Tables("Trabajo_profesional").Rows.Count = 0 Then   'Si no tiene un trabajo profesional principal relacionado
                        sExpedientesCodigo = "(" & iAux.ToString & ")"
                        iIdTrabajoProfesionalPrincipal = iAux
                    Else
                        'Compongo la lista de expedientes que componen el trabajo profesional principal
                        dbCmd = Consultas.dbCmdSelectExpedientesTrabajoProfesional(dataset.Tables("Trabajo_Profesional").Rows(0)("Id_trabajo_Profesional"))
                        Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Expedientes_Trabajo_Profesional")
                        For Each dtrAux In dataset.Tables("Expedientes_Trabajo_Profesional").Rows
                            sExpedientesCodigo &= dtrAux(ID_EXPEDIENTE) & ","
                            iIdTrabajoProfesionalPrincipal = CInt(dtrAux(ID_EXPEDIENTE))
                        Next
                        sExpedientesCodigo = sExpedientesCodigo.Substring(0, sExpedientesCodigo.LastIndexOf(",")) & ")"
                    End If


                Case TiposCodigos.Envio
                    'Se obtiene el trabajo profesional que esta contando el envio
                    dbCmd = Consultas.dbCmdSelectTrabajoProfesionalFromCodigoEnvio(sCodigo)
                    sAux = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
                    ' An empty scalar means no trabajo profesional is tied to this envio code.
                    If sAux = String.Empty Then
                        'No tengo un trabajo profesional del que haya obtenido su codigo de envio
                        'Si no tiene el formato correcto de envio
                        If sCodigo.IndexOf("-") > -1 Then
                            ' An envio code with no matching trabajo is split at the first
                            ' "-", and only the part before it is kept as an expediente code.
                            ' For example, "A-B" is looked up as "A". A code with no "-" ends
                            ' with sError "22".
                            sCodigo = sCodigo.Split("-")(0) 'lo parto contra - y me quedo con la parte del expediente
                        Else
                            sError = "22"
                            Return Nothing
                        End If
                        iAux = GetIdExpedienteCodigo(sCodigo)
                        If iAux = 0 Then
                            sError = "22"
                            Return Nothing
                        Else
                            dataset = New DataSet  'hay que volver a crear el dataset por los posibles residuos que hubiese 
                            dataset.EnforceConstraints = False
                            dbCmd = Consultas.dbCmdSelectTrabajoProfesional(iAux)
                            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Trabajo_Profesional")
                            If dataset Is Nothing OrElse dataset.Tables.Count = 0 OrElse dataset.Tables("Trabajo_profesional").Rows.Count = 0 Then   'Si no tiene un trabajo profesional principal relacionado
                                sExpedientesCodigo = "(" & iAux.ToString & ")"
                                iIdTrabajoProfesionalPrincipal = iAux
                            Else
                                'Compongo la lista de expedientes que componen el trabajo profesional principal
                                dbCmd = Consultas.dbCmdSelectExpedientesTrabajoProfesional(dataset.Tables("Trabajo_Profesional").Rows(0)("Id_trabajo_Profesional"))
                                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Expedientes_Trabajo_Profesional")
                                For Each dtrAux In dataset.Tables("Expedientes_Trabajo_Profesional").Rows
                                    sExpedientesCodigo &= dtrAux(ID_EXPEDIENTE) & ","
                                    iIdTrabajoProfesionalPrincipal = CInt(dtrAux(ID_EXPEDIENTE))
                                Next
                                sExpedientesCodigo = sExpedientesCodigo.Substring(0, sExpedientesCodigo.LastIndexOf(",")) & ")"
                            End If
                        End If
                    Else
                        ' Here sAux holds the trabajo profesional id returned by the envio
                        ' lookup.
                        dbCmd = Consultas.dbCmdSelectTrabajoProfesional(sAux)
                        Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Trabajo_Profesional")
                        If dataset Is Nothing OrElse dataset.Tables.Count = 0 OrElse dataset.Tables("Trabajo_profesional").Rows.Count = 0 Then
                            sError = "21"
                            Return Nothing
                        End If
                        'Compongo la lista de expedientes que componen el trabajo profesional principal
                        dbCmd = Consultas.dbCmdSelectExpedientesTrabajoProfesional(dataset.Tables("Trabajo_Profesional").Rows(0)("Id_trabajo_Profesional"))
                        Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Expedientes_Trabajo_Profesional")
                        If dataset.Tables("Expedientes_Trabajo_Profesional") Is Nothing OrElse dataset.Tables("Expedientes_Trabajo_Profesional").Rows.Count = 0 Then
                            sError = "23"
                            Return Nothing
                        End If
                        For Each dtrAux In dataset.Tables("Expedientes_Trabajo_Profesional").Rows
                            sExpedientesCodigo &= dtrAux(ID_EXPEDIENTE) & ","
                            iIdTrabajoProfesionalPrincipal = CInt(dtrAux(ID_EXPEDIENTE))
                        Next
                        sExpedientesCodigo = sExpedientesCodigo.Substring(0, sExpedientesCodigo.LastIndexOf(",")) & ")"
                    End If
            End Select

#Region "Tablas del dataset necesarias para poder publicar el documento"

            '-1--Obtencion del contenido de la tabla "documentos" para el trabajo profesional o para el expediente, depende de iTipoCodigo
            dbCmd = Consultas.dbCmdSelectExpedientes(sExpedientesCodigo)
            ' Only the first expediente row is used for addresses, so this line assumes the
            ' Expedientes query returned at least one row.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Expedientes")
            'Se guardan las direcciones en el objeto dataset
            GetDireccionesExpediente(CInt(dataset.Tables("Expedientes").Rows(0)(ID_EXPEDIENTE)), dataset, TiposAplicacionesOrigen.ApplicacionExternaSolteVan)

            'Incluimos en el dataSet del expediente el id de la encomenda que nos interesa
            Dim bTieneComunicacionAberta As Boolean = False
            Dim bTieneComunicacionNoAberta As Boolean = False
            Dim bIsCorrect As Boolean = False
            Dim numPresentacion As Integer = 0
            ' Only the returned id is used here; the flags and number filled ByRef are not
            ' read afterwards.
            iIdDocumentoComunicacionEncomenda = ComprobarExisteComunicacionEncomenda(Nothing, iIdTrabajoProfesionalPrincipal, bTieneComunicacionAberta, bTieneComunicacionNoAberta, bIsCorrect, numPresentacion)
            ' Columns added by name alone are of type String, so the integer ids assigned
            ' below are stored as their text.
            dataset.Tables("Expedientes").Columns.Add("Id_Documento_Encomenda_Actual")
            dataset.Tables("Expedientes").Columns.Add("Id_Tipo_Grupo_Tematico_Actual")
            dataset.Tables("Expedientes").Columns.Add("Id_Tipo_Autorizacion_Municipal_Actual")
            dataset.Tables("Expedientes").Columns.Add("Descripcion_Encomenda_Actual")
            ' The current encomenda values are written only to the first expediente row; the
            ' other rows keep these columns empty.
            If dataset.Tables("Expedientes").Rows.Count > 0 Then
                If iIdDocumentoComunicacionEncomenda > 0 Then
                    'atribuimos el valor
                    dataset.Tables("Expedientes").Rows(0).Item("Id_Documento_Encomenda_Actual") = iIdDocumentoComunicacionEncomenda
                    iIdTipoGrupoObra = oDocumento.DameValorCampoEnDocumento(iIdTrabajoProfesionalPrincipal, iIdDocumentoComunicacionEncomenda, "id_tipo_grupo_obra")
                    iIdTipoAutorizacionMunicipal = oDocumento.DameValorCampoEnDocumento(iIdTrabajoProfesionalPrincipal, iIdDocumentoComunicacionEncomenda, "id_tipo_autorizacion_municipal")
                    dataset.Tables("Expedientes").Rows(0).Item("Id_Tipo_Grupo_Tematico_Actual") = iIdTipoGrupoObra
                    dataset.Tables("Expedientes").Rows(0).Item("Id_Tipo_Autorizacion_Municipal_Actual") = iIdTipoAutorizacionMunicipal
                    ' The description is filled only when a grupo de obra was found, that is,
                    ' when the value is greater than 0.
                    If iIdTipoGrupoObra > 0 Then dataset.Tables("Expedientes").Rows(0).Item("Descripcion_Encomenda_Actual") = GetDescripcionTipoEncomenda(iIdTipoGrupoObra, iIdTipoAutorizacionMunicipal, TiposAplicacionesOrigen.ApplicacionExternaSolteVan)
                End If

            End If

            ' The default -1 requests the documents of every expediente in the list. Any other
            ' value restricts the query to that document.
            If iIdDocumentoPedido = -1 Then
                dbCmd = Consultas.dbCmdSelectConcellosDocumento(sExpedientesCodigo)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, TABLA_DOCUMENTOS)
            Else
                dbCmd = Consultas.dbCmdSelectConcellosDocumento(sExpedientesCodigo, iIdDocumentoPedido)
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, TABLA_DOCUMENTOS)
            End If

            'recogemos la version actual del modelo para poder calcular los Ids_Tipos_Fases_Normalizados 
            'a partir de los Ids_Tipos_Subfases_Normalizados que obtenemos de la consulta de ConcellosDocumento 
            oDocumento.FormatearColumnasTrabajoTiposModificaciones(dataset.Tables(TABLA_DOCUMENTOS))
            ' Table lookup by name ignores case when only one table matches, so "documentos"
            ' finds the TABLA_DOCUMENTOS table. This rename must come before the Trabajo table
            ' is renamed to TABLA_DOCUMENTOS below, because two tables cannot share the name
            ' "Documentos".
            dataset.Tables("documentos").TableName = "Documento"

            ' The values set on the expediente row above mark it as modified. AcceptChanges
            ' leaves every row Unchanged before the tables are reshaped.
            dataset.AcceptChanges()

            ' The renames that follow expect the dataset to hold tables named "Trabajo" and
            ' "Emplazamientos" once this call returns.
            oEstructuraDocumental.FormateaTablasParaConcellos(dataset)


            'TRABAJO
            dataset.Tables("Trabajo").Columns(ID_TRABAJO).ColumnName = "Id_Documento"
            dataset.Tables("Trabajo").Columns("Id_Tipo_Titulo").ColumnName = "Id_Tipo_Documento_Titulo"
            dataset.Tables("Trabajo").Columns("Fecha_Tramitacion").ColumnName = "Fecha_Visado"

            ' Only the casing changes. Column names keep this exact spelling when the dataset
            ' is written out, for example as XML.
            dataset.Tables("Trabajo").Columns("expediente_codigo").ColumnName = EXPEDIENTE_CODIGO

            dataset.Tables("Trabajo").Columns("titulo").ColumnName = TITULO


            dataset.Tables("Emplazamientos").TableName = TABLA_DIRECCIONES
            ' From here on, TABLA_DOCUMENTOS names the Trabajo table, not the documents loaded
            ' earlier, which now live under "Documento".
            dataset.Tables("Trabajo").TableName = TABLA_DOCUMENTOS
            ' Marks all rows Unchanged again after the renames, so the returned dataset
            ' carries no pending changes.
            dataset.AcceptChanges()
            ' Reports "23" when the renamed Trabajo table is missing or has no rows.
            If dataset.Tables(TABLA_DOCUMENTOS) Is Nothing OrElse dataset.Tables(TABLA_DOCUMENTOS).Rows.Count = 0 Then
                sError = "23"
                Return Nothing
            End If

            '2--Obtencion de los IdsTipos de las fases principales por las que esta atravesando el documento actual
            dbCmd = Consultas.dbCmdSelectDocumentosRamas(sExpedientesCodigo, iIdDocumentoPedido)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Documentos_Ramas")

            '2.1--Obtencion de los Agentes intervinientes del documento
            oDocumento.DameAgentesDocumento(Nothing, dataset, iIdTrabajoProfesionalPrincipal, iIdDocumentoPedido, False, TiposAplicacionesOrigen.ApplicacionExternaSolteVan)

            '3--Obtencion de las versiones de las estructuras con sus archivos independientes
            dbCmd = Consultas.dbCmdSelectDocumentosVersionesEstructuraDocumentalArchivos(sExpedientesCodigo, iIdDocumentoPedido)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Versiones_Estructuras_Archivos")

            '4-Obtención de los metros cuadrados de cada expediente
            dbCmd = Consultas.dbCmdSelectExpedientesSuperficies(sExpedientesCodigo, iIdDocumentoPedido)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Superficies")

#End Region

#Region "Tablas del dataset necesarias para configurar los paneles adaptativos"

            'Tabla que me sirve para agrupar los tipos de documento
            dbCmd = Consultas.dbCmdSelectAgrupacionDeTipoDocumento()
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Agrupaciones")

            '--Tablas de las fuentes de datos
            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Usos_Supervision_tecnica")
            ' Several lookup tables are stored under a name different from their source table.
            ' For example, Tipos_Autorizacion_Municipal is stored as
            ' Tipos_Tramitacion_Municipal, and consumers must use the dataset name.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Usos")
            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Baremacion_Plantas")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Plantas")
            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Documentos_Titulos")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Documentos")
            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_TP_Ramas")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Ramas")

            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Estructuras")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Estructuras")
            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Documentacion")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Documentacion")


            'Obtención de los tipos de funciones de colegiado y al mismo tiempo formatearlas en IdTipo,Descripcion
            oTablasTipos.DameTablaSelect(dataset, "Tipos_Funciones", "Select id_funcion, descripcion as Nombre, codigo from  tipos_documentos_funciones_colegiados where id_funcion>=30 And id_funcion<=33 And fecha_final Is null")
            'Obtencion de los tipos de colegiado y al mismo tiempo formatearlos en IdTipo,Descripcion
            oTablasTipos.DameTablaSelect(dataset, "Tipos_Colegiados", "Select id_tipo_colegiado,descripcion as Nombre from tipos_arq_colegiados where fecha_final Is null And id_tipo_colegiado in (1,2) ")
            'Obtencion de los tipos de otros tecnicos y al mismo tiempo formatearlos en IdTipo,Descripcion
            oTablasTipos.DameTablaSelect(dataset, "Tipos_OtrosTecnicos", "Select id_tipo_profesional As id_tipo_agente,descripcion as Nombre from tipos_profesionales where fecha_final Is null")

            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Wizard_Grupos_Raiz")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Wizard_Grupos_Raiz")
            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Wizard_Grupos_Tematicos")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Wizard_Grupos_Tematicos")
            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Autorizacion_Municipal")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Tramitacion_Municipal")
            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Wizard_Fases")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Wizard_Fases")

            dbCmd = Consultas.dbCmdSelectTablaTiposIdiomas("Tipos_Documentos_VisadoTramite")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataset, "Tipos_Documentos_VisadoTramite")
            Return dataset

#End Region

        Catch oEx As GenLogEx
            ' An exception that is already a logged exception passes up unchanged. Any other
            ' exception is written to the log and replaced by a new one.
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New GenLogEx
        Finally
            ' The return value was evaluated before Finally runs, so clearing this local does
            ' not affect the dataset handed to the caller.
            dataset = Nothing
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            oTablasTipos = Nothing
            oEstructuraDocumental = Nothing
            oDocumento = Nothing
        End Try

    End Function

#End Region
#End Region

#Region "Métodos públicos"

#Region "Interachiving19"

    ''' <summary>
    ''' Devuelve un dataset con la información de la consulta de asesoramento iduncamente identifincada por su expediente
    ''' </summary>
    ''' <param name="sExpedienteCodigo">Código del expediente</param>
    ''' <param name="sUsuario">usuaario</param>
    ''' <param name="sClave">clave</param>
    ''' <returns>Dataset con la información</returns>
    ''' <remarks></remarks>
    Public Function dSetConsultasAsesoriaExpediente(ByVal sExpedienteCodigo As String, ByVal sUsuario As String, ByVal sClave As String) As DataSet
        Dim oWsServiciosExternos As New TortafenWSConsultas.WebServiceServiciosExternos
        Dim oDataset As DataSet
        Try

            oDataset = oWsServiciosExternos.GetDSetConsultaExpediente(sExpedienteCodigo)
            ' The first table, when present, is renamed "consulta"; an empty result is
            ' returned as is.
            If oDataset.Tables.Count > 0 Then
                oDataset.Tables(0).TableName = "consulta"
            End If
            Return oDataset
        Catch oEx As GenLogEx
            Throw oEx
        Catch ex As Exception
            Throw New GenLogEx
        End Try
    End Function

    ''' <summary>
    ''' Devuelve un dataset con la información colgada del expediente si lo hubiese
    ''' </summary>
    ''' <param name="siIdColegiado">Código del expediente</param>
    ''' <returns>Dataset con la información</returns>
    ''' <remarks></remarks>
    Public Function dSetConsultasAsesoriaColegiado(ByVal siIdColegiado As String) As DataSet
        Dim oWsServiciosExternos As New TortafenWSConsultas.WebServiceServiciosExternos
        Dim oDataset As DataSet
        Try

            'Esta llamada es diferente de sus idénticas, para esta ves se indica que es al revés en vez de primero coexpediente_codio(si no se kieren los coexpedientes se le pasa el expedientecodigo), segundo colegiado_num
            oDataset = oWsServiciosExternos.GetDSetConsultaColexiado(Nothing, siIdColegiado, Nothing, False)
            ' The first table, when present, is renamed "consulta"; an empty result is
            ' returned as is.
            If oDataset.Tables.Count > 0 Then
                oDataset.Tables(0).TableName = "consulta"
            End If
            Return oDataset
        Catch oEx As GenLogEx
            Throw oEx
        Catch ex As Exception
            Throw New GenLogEx
        End Try
    End Function


    ''' <summary>
    ''' Devuelve el número de consultas que tiene pendiente el usuario como tramitador
    ''' </summary>
    ''' <param name="sUsuario">Nombre del usuario</param>
    ''' <param name="sClave">Clave del usuario</param>
    ''' <returns>numero</returns>
    ''' <remarks></remarks>
    Public Function DameNumeroConsultasAsesoriaExpediente(ByVal sUsuario As String, ByVal sClave As String) As Integer
        Dim oWsServiciosExternos As New TortafenWSConsultas.WebServiceServiciosExternos
        Dim sDataset As DataSet

        Try
            Dim iNumConsultas As Integer
            ' A failed web service call yields -1 instead of an exception. Callers must treat
            ' -1 as "unknown", which is different from 0 pending consultations.
            Try
                iNumConsultas = oWsServiciosExternos.GetNumConsultasPendientesProcesarUsuario(sUsuario)
            Catch ex As Exception
                iNumConsultas = -1
            End Try
            Return iNumConsultas
        Catch oEx As GenLogEx
            Throw oEx
        Catch ex As Exception
            Throw New GenLogEx
        End Try

    End Function

    'Obtiene el objeto Rest con la información
    'Comprobacion uuid sobre nueva solucion
    Public Function DameHtmlConsultaAsesoria(suuid As String, sUsuario As String, sClave As String) As String
        Dim smensaje As String = ""
        Dim surl As String
        Dim oRestUtils As New RestUtils
        Dim rest As String
        Dim sDataset As DataSet

        Try
            'RESTAPI
            surl = System.Configuration.ConfigurationSettings.AppSettings("URL_RESTEdicionAsesoramentoPendentesAsignar")

            Dim sRutaXSLT As String
            sRutaXSLT = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaxsltAsesoria")

            ' The configured address receives the uuid as a query parameter, and the user's
            ' credentials are passed to the request.
            rest = oRestUtils.GetRest(surl & "?uuid=" + suuid, sUsuario, sClave)
            ' The XML declaration is removed before the transformation by exact text match. A
            ' declaration with single quotes or different spacing stays in place.
            rest = rest.Replace("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & " ?>", "")
            Return CrearMensaje(rest, sRutaXSLT)
        Catch oEx As GenLogEx
            Throw oEx
        Catch ex As Exception
            Throw New GenLogEx
        End Try
    End Function

    'Subrutina para crear el mensaje que se visualizara
    Private Function CrearMensaje(ByVal sXML As String, ByVal sRutaXSL As String) As String
        Try
            ' Without a configured template, the failure is logged and the raw XML is returned
            ' instead of HTML. The cleanup below still runs on it.
            If sRutaXSL Is Nothing OrElse sRutaXSL.Trim = "" Then
                Dim oEx As Exception = New Generic.ServiceComponents.BusinessException("Plantilla inexistente para componer la información antigua")
                LogServer.SaveErrorInLogFile(oEx, {sXML, sRutaXSL})
                CrearMensaje = sXML
            Else
                CrearMensaje = XmlUtils.XSLTransformation(sXML, False, sRutaXSL, True)
            End If
            ' The transformation output can contain markup as escaped text. These replacements
            ' turn every &lt; and &gt; in the result into real angle brackets.
            CrearMensaje = CrearMensaje.Replace("&lt;", "<")
            CrearMensaje = CrearMensaje.Replace("&gt;", ">")
            ' VB string literals have no escape sequences, so the backslashes are literal
            ' characters. Both markers are deleted wherever they appear.
            CrearMensaje = CrearMensaje.Replace("#@\\@#", "")
            CrearMensaje = CrearMensaje.Replace("#@//@#", "")
        Catch oEx As GenLogEx
            Throw oEx
        Catch ex As Exception
            ' The log entry keeps the input XML and template path so the failing input can be
            ' reproduced.
            LogServer.SaveErrorInLogFile(ex, {sXML, sRutaXSL})
            Throw New GenLogEx
        End Try
    End Function

#End Region

#End Region

#End Region

End Class
