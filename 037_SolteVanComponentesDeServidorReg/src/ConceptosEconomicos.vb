' Maintains the economic concepts of a document in a case file. It saves edited colegiado and
' encargante rows, editable concepts, minutas and fees, turns provisional minutas into concept
' rows, and generates or previews automatically computed concepts. The public entry points first
' read the document's delegations. They then write each part through Consultas commands on the
' DBCentral database, or through ResumenesEconomicos and DatosTecnicos. Most of them finish by
' re-reading the document's concepts with a summary. The generation and preview methods share
' per-call state in the instance fields, filling them at the start and clearing them in Finally.
' Every method logs unexpected errors and rethrows them as LogSavedException.
Imports System.Data.SqlClient
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.HTTPModule
Imports System.Web
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.ServiceComponents.Server
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.WorkFlow.Server.ProcessManager
Imports Generic.WorkFlow.Client



Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Set from integer ids by ActualizarConceptosEconomicosInfoEditables and
    ''' dSetPrevisualizaMinutasAutomaticas; because the field is a String, the id is held as its
    ''' text form, so 125 is stored as "125".
    ''' </summary>
    Private m_iIdExpediente As String
    Private m_iIdDocumento As String
    Private m_sCodigoExpediente As String
    Private m_sCodigoDocumento As String
    ''' <summary>
    ''' Both DataSets are working state for a single generation or preview call: those methods
    ''' create them at the start and set them to Nothing in Finally, so nothing should rely on them
    ''' between calls.
    ''' </summary>
    Private m_dSetConceptosEconomicosGeneracionInfo As DataSet 'DataSet con la información de los documentos basicos
    Private m_dSetConceptosEconomicosDocumento As DataSet 'DataSet con los conceptos economicos del documento
    Private Const TABLA_TIPOS_CONCEPTOS_ECONOMICOS As String = "TIPOS_Conceptos_Economicos" 'Nombre de la tabla en donde se almacenan los tipos de conceptos economicos.
    Private Const TABLA_CONCEPTOS_ECONOMICOS As String = "Conceptos_Economicos" 'Nombre de la tabla en donde se almacenan los conceptos economicos.
    Private Const TABLA_CONCEPTOS_ECONOMICOS_VISADO As String = "Conceptos_Economicos_Visado" 'Nombre de la tabla en donde se almacenan los conceptos economicos relacionados con un visado.
    Private Const TABLA_MINUTAS As String = "Minutas" 'Nombre de la tabla en donde se almacenan las minutas.

    'Nombres de las tablas generadas con sentencias
    Public Const CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS As String = "Conceptos_Economicos_Info_Colegiados"
    Public Const CONCEPTOS_ECONOMICOS_INFO_DESCUENTOS_PERSONALES As String = "Conceptos_Economicos_Info_Descuentos_Personales"
    Public Const CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES As String = "Conceptos_Economicos_Info_Encargantes"
    Public Const CONCEPTOS_ECONOMICOS_INFO_HONORARIOS As String = "Conceptos_Economicos_Info_Honorarios"
    Public Const CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO As String = "Conceptos_Economicos_Info_Documento"
    Public Const CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES As String = "Conceptos_Economicos_Info_Profesionales"
    Public Const CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE As String = "Conceptos_Economicos_Info_Cfo_Tramite"
    Public Const CONCEPTOS_ECONOMICOS_INFO_CFO_DILIGENCIA As String = "Conceptos_Economicos_Info_Cfo_Diligencia"
    Public Const CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS_DEL_ECO As String = "Conceptos_Economicos_Info_Colegiados_Del_Eco"
    Public Const CONCEPTOS_ECONOMICOS_INFO_MINUTAS As String = "Conceptos_Economicos_Info_Minutas"
    Public Const CONCEPTOS_ECONOMICOS_INFO_EXPEDIENTE_ATRIBUTOS As String = "Conceptos_Economicos_Info_Expediente_Atributos"
    Private Const CONCEPTOS_ECONOMICOS_INFO_ESTADO As String = "Conceptos_Economicos_Info_Estado"
    Public Const CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE As String = "Conceptos_Economicos_Info_Estado_Tramite"
    ''' <summary>
    ''' Key under which the concepts table is read back from the working DataSet right after
    ''' CreaTablaConceptos' result is added; if the two names ever differed, Tables() would return
    ''' Nothing and the later steps would fail.
    ''' </summary>
    Public Const CONCEPTOS_ECONOMICOS_DOCUMENTO As String = "Conceptos_Economicos_Documento"
    Public Const CONCEPTOS_ECONOMICOS_DOCUMENTO_EDITABLES As String = "Conceptos_Economicos_Documento_Editables"
    Public Const DOCUMENTO_DATOS_ECONOMICOS_INTRODUCIDOS As String = "Documento_Datos_Economicos_Introducidos"
    Public Const DOCUMENTO_CERTIFICACIONES_REALIZADAS As String = "Documento_Certificaciones_Realizadas"
    Public Const DOCUMENTO_TRAMITADO As String = "Documento_Tramitado"
    Public Const DOCUMENTO_APROBADO_TECNICO As String = "Documento_Aprobado_Tecnico"
    Public Const DOCUMENTO_REV_ADM_CONFIRMADA As String = "Documento_Rev_Adm_confirmada"
    Public Const DOCUMENTO_BAREMADO As String = "Documento_Baremado"
    Public Const DOCUMENTO_RETIRADA_ACEPTADA As String = "Documento_Retirada_Aceptada"

    ''' <summary>
    ''' Written into an encargante's IRPF column when it arrives as DBNull, so the update command
    ''' and the later tax step receive 0 instead of a null.
    ''' </summary>
    Public Const ID_PORCENTAJE_IRPF_CERO As Integer = 0

    Private Const CONCEPTOS_ECONOMICOS_CALCULADOS As String = "Conceptos_Economicos_Calculados"
    Private Const CONCEPTOS_ECONOMICOS_INFO_SOCIEDADES_COLEGIADOS_INFO_DESCUENTOS As String = "Conceptos_Economicos_Info_Sociedades_Colegiados_Descuentos"
    ''' <summary>
    ''' Table name the workflow overload loads a document's automatic concepts into; zero rows there
    ''' is what lets generation run.
    ''' </summary>
    Public Const CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS As String = "Conceptos_Economicos_Documento_Automaticos"
    Private Const RESUMEN_DOCUMENTOS As String = "Resumen_Documentos"
    Private Const TIPOS_CONCEPTOS_ECONOMICOS_EDITABLES_VIGENTES As String = "Tipos_Conceptos_Economicos_Editables_Vigentes"

    'Nombres de las tablas generadas con procedimientos almacenados
    Private Const CONCEPTOS_ECONOMICOS_IDENTIFICADOR_COLEGIADO As String = "Conceptos_Economicos_Identificador_Colegiado"

    'Nombres de columnas y tablas
    Private Const ID_EXPEDIENTE As String = "Id_Expediente"
    Private Const ID_DOCUMENTO As String = "Id_Documento"
    Private Const FECHA_ENTRADA As String = "Fecha_Entrada"
    Private Const ID_DELEGACION_ECONOMICA As String = "Id_Delegacion_Economica"
    Private Const ID_DELEGACION_TRAMITE As String = "Id_Delegacion_Tramite"
    Private Const ID_TIPO_DOCUMENTO_TITULO As String = "Id_Tipo_Documento_Titulo"
    Private Const ID_TRATAMIENTO_FORMATO As String = "Id_Tratamiento_Formato"
    Private Const VALOR As String = "Valor"
    Private Const HONORARIOS_REFERENCIA As String = "Honorarios_Referencia"
    Private Const HONORARIOS_REALES As String = "Honorarios_Reales"
    Private Const HONORARIOS_FINALES As String = "Honorarios_Finales"
    Private Const PRECIO_FINAL As String = "Precio_Final"
    Private Const ID_ENTIDAD As String = "Id_Entidad"
    Private Const ID_TIPO_COLEGIADO As String = "Id_Tipo_Colegiado"
    Private Const ID_COLEGIADO As String = "Id_Colegiado"
    ''' <summary>
    ''' PORCENTAJE_COLEGIADO, PORCENTAJE_ENCARGANTE and PORCENTAJE all hold "Porcentaje",
    ''' NOMBRE_COLEGIADO and NOMBRE_ENCARGANTE share "Nombre", and IRPF and IMPORTEIRPF share
    ''' "Irpf"; they are separate constants, so changing one leaves the others pointing at the old
    ''' column.
    ''' </summary>
    Private Const PORCENTAJE_COLEGIADO As String = "Porcentaje"
    Private Const ID_GESTION_COBRO As String = "Tipo_Gestion_Cobro"
    Private Const NOMBRE_COLEGIADO As String = "Nombre"
    Private Const ID_IRPF As String = "Id_Irpf"
    Private Const RESENA As String = "Resena"
    Private Const ID_CANAL As String = "Id_Canal"
    Private Const ID_ENCARGANTE As String = "Id_Encargante"
    Private Const PORCENTAJE_ENCARGANTE As String = "Porcentaje"
    Private Const NOMBRE_ENCARGANTE As String = "Nombre"
    Private Const IRPF As String = "Irpf"
    Private Const ID_PROFESIONAL As String = "Id_Profesional"
    Private Const IDENTIFICADOR_DESCUENTO_PERSONAL As String = "Identificador_Descuento"
    Private Const PORCENTAJE_DESCUENTO_PERSONAL As String = "Porcentaje_Descuento"
    Private Const PORCENTAJE_COLEGIADO_SOCIEDAD As String = "Porcentaje_Participacion"
    Private Const IDENTIFICADOR As String = "Identificador"
    Private Const ID_TIPO_CONCEPTO As String = "Id_Tipo_Concepto"
    Private Const SIGNO As String = "Signo"
    Private Const PORCENTAJE As String = "Porcentaje"
    Private Const PORCENTAJEIVA As String = "PorcentajeIVA"
    Private Const PORCENTAJEIRPF As String = "PorcentajeIRPF"
    Private Const DESCRIPCION As String = "Descripcion"
    Private Const DESCRIPCIONMOV As String = "DescripcionMov"
    Private Const ID_CONCEPTO As String = "Id_Concepto"
    Private Const ID_ENTIDAD_EMISORA As String = "Id_Entidad_Emisora"
    Private Const ID_ENTIDAD_DESTINO As String = "Id_Entidad_Destino"
    Private Const IMPORTE As String = "Importe"
    Private Const IMPORTEIRPF As String = "Irpf"
    Private Const IVA As String = "Iva"
    Private Const FECHA As String = "Fecha"
    Private Const ESTATUS_CONCEPTO As String = "Estatus"
    Private Const ID_ENTIDAD_EMISORA_NOMBRE As String = "Emite"
    Private Const ID_ENTIDAD_DESTINO_NOMBRE As String = "Recibe"
    Private Const AUTOMATICO As String = "Automatico"
    Private Const ID_DELEGACION_CONCEPTO As String = "Id_Delegacion"
    Private Const ID_CONCEPTO_RELACIONADO As String = "Id_Concepto_Relacionado"
    Private Const IMPORTETOTAL As String = "Total"
    Private Const ID_CONCEPTO_PROVISIONAL As Integer = -1
    Private Const TIPO_ENTIDAD_PARA_NAVISION As String = "Tipo_Entidad_Para_Navision"
    Private Const ID_INFORMACION As String = "Id_Informacion"
    Private Const TITULO_EXPEDIENTE As String = "Expediente_Titulo"
    Private Const EMPLAZAMIENTO_EXPEDIENTE As String = "Emplazamiento"
    Private Const TITULO_DOCUMENTO As String = "Documento_Titulo"
    Private Const ENCARGANTES As String = "Encargantes"
    Public Const CONCEPTOS_ECONOMICOS_INFORMACION As String = "Conceptos_Economicos_informacion"
    Private KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"
    Private KEY_FECHA_ENTRADA_DECRETO As String = "FechaEntradaDecreto"

    'ACCIONES PROGRAMADAS
    'Esta función actualiza la información de la hoja de costes con los honorarios reales introducidos
    Public Function ActualizarConceptosEconomicosInfo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                      ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable, _
                                                      ByVal dTableConceptosEditables As DataTable, ByVal dTableHonorarios As DataTable, _
                                                      ByVal dTableInfoMinutas As DataTable, _
                                                      ByVal sUsuario As String) As DataSet
        ' Saves every editable part of the economic data sheet and returns the refreshed concepts
        ' with their summary. The steps commit independently: colegiados and encargantes each in
        ' their own transaction, then editable concepts, minutas, collection type and fees through
        ' separate calls. A failure in a later step therefore leaves the earlier ones saved. Order
        ' also matters for the data: the encargante update writes 0 into null IRPF cells of
        ' dTableEncargantes before that same table is passed to the minuta tax step.
        Dim oDatosTecnicos As New DatosTecnicos()
        Dim oResumenesEconomicos As ResumenesEconomicos
        Dim oResumenesEconomicosDos As ResumenesEconomicos
        Dim dtDelegacionEconomica As Integer
        Dim dtDelegacionTramite As Integer
        Try
            ' Both delegations are read once up front: the economic one feeds the minuta tax
            ' calculation, and the processing one is stamped on the editable concepts and on the
            ' rebuilt minuta rows.
            dtDelegacionEconomica = GetDelegacionEconomicaDocumento(iIdExpediente, iIdDocumento)
            dtDelegacionTramite = GetDelegacionTramiteDocumento(iIdExpediente, iIdDocumento)
            'Actualizamos las tablas referentes a los datos editables de los colegiados y encargantes
            'en el documento.
            ActualizarConceptosEconomicosInfoColegiados(dTableColegiados, sUsuario)
            ActualizarConceptosEconomicosInfoEncargantes(dTableEncargantes, sUsuario)
            'Actualizamos los conceptos editables.
            If dTableConceptosEditables IsNot Nothing Then
                oResumenesEconomicos = New ResumenesEconomicos()
                oResumenesEconomicos.ActualizarConceptosEconomicosEditablesDocumento(dTableConceptosEditables, sUsuario, dtDelegacionTramite)
            End If

            'Si en el documento cambia la información de las minutas hay que comprobarlo.
            oResumenesEconomicosDos = New ResumenesEconomicos()
            GetCodigoDocumento(iIdExpediente, iIdDocumento)
            ''Si hay cambios hay que modificar las minutas.
            oResumenesEconomicosDos.ActualizaConceptosEconomicosMinutasDocumento(iIdExpediente, iIdDocumento, _
                                    PreparaMinutasProvisionalesParaGrabacion( _
                                    AplicaImpuestosMinutasProvisionales(iIdExpediente, iIdDocumento, dTableInfoMinutas, dTableColegiados, dTableEncargantes, dtDelegacionEconomica, _
                                                                        ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.GestionEconomicaAdministracionDocumento), _
                                    iIdExpediente, iIdDocumento, dtDelegacionTramite), sUsuario)
            'Actualizamos el tipo de gestion de cobro del en la tabla de documento colegiados en la hoja de datos economicos y en la hoja de minutas.
            ActualizarTipoGestionCobroColegiadoEnDocumento(dTableColegiados, dTableInfoMinutas, sUsuario)

            'Actualizamos los honorarios reales introducidos en el documento
            If Not dTableHonorarios Is Nothing Then
                ' Fees are written only when bDocumentoModoCalculoPrecioYNoBases, called with
                ' Date.MinValue as its date, returns False; in price-calculation mode
                ' dTableHonorarios is ignored even when supplied.
                If Not oDatosTecnicos.bDocumentoModoCalculoPrecioYNoBases(iIdExpediente, iIdDocumento, Date.MinValue) Then
                    oDatosTecnicos = New DatosTecnicos
                    oDatosTecnicos.ActualizaHonorarios(dTableHonorarios, sUsuario)
                End If
            End If

            ' The returned DataSet is re-read from the database after all writes, so it reflects
            ' what was stored rather than the tables the caller sent.
            Return dSetGetConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, False, False, "")

        Catch ex As LogSavedException
            ' A LogSavedException was already logged where it was raised, so it is rethrown as is;
            ' any other exception is logged here and replaced by a new LogSavedException, keeping
            ' one exception type and one log entry per failure.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oResumenesEconomicosDos = Nothing
            oResumenesEconomicos = Nothing
        End Try
    End Function

    'Esta función actualiza la información de conceptos editables.
    Public Function ActualizarConceptosEconomicosInfoEditables(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                      ByVal dTableConceptosEditables As DataTable, ByVal sUsuario As String) As DataSet
        ' Saves only the editable concepts, using the document's processing delegation, and
        ' returns the refreshed concepts with summary; it also records the ids in the instance
        ' fields before doing so.
        Dim oResumenesEconomicos As ResumenesEconomicos
        Dim dtDelegacionEconomica As Integer
        Dim dtDelegacionTramite As Integer
        Try
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            dtDelegacionEconomica = GetDelegacionEconomicaDocumento(iIdExpediente, iIdDocumento)
            dtDelegacionTramite = GetDelegacionTramiteDocumento(iIdExpediente, iIdDocumento)
            oResumenesEconomicos = New ResumenesEconomicos()
            oResumenesEconomicos.ActualizarConceptosEconomicosEditablesDocumento(dTableConceptosEditables, sUsuario, dtDelegacionTramite)
            GetCodigoDocumento(iIdExpediente, iIdDocumento)

            Return dSetGetConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, False, False, "")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oResumenesEconomicos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts the minuta rows of the data sheet into rows of the concepts table so they can be
    ''' saved. When bCompruebaCambiosEnTabla reports no changes, the freshly created table is
    ''' returned empty and no minuta row is copied. Otherwise each non-deleted minuta row yields one
    ''' concept row, in table order.
    ''' </summary>
    Public Function PreparaMinutasProvisionalesParaGrabacion(ByVal dTableInfoMinutas As DataTable, ByVal iIdExpediente As Integer, _
                                                             ByVal iIdDocumento As Integer, ByVal iIdDelegacionTramite As Integer) As DataTable
        Dim tran As IDbTransaction = Nothing
        Dim oRowMinutas As DataRow
        Dim oRowConceptosEconomicos As DataRow
        Dim i As Integer
        Dim dtConceptosEconomicos As DataTable
        Try
            dtConceptosEconomicos = CreaTablaConceptos()

            If bCompruebaCambiosEnTabla(dTableInfoMinutas) Then
                For i = 0 To (dTableInfoMinutas.Rows.Count - 1)
                    oRowMinutas = dTableInfoMinutas.Rows(i)
                    ' Deleted rows are skipped because reading the fields of a DataRow in the
                    ' Deleted state throws; they simply produce no concept row.
                    If oRowMinutas.RowState <> DataRowState.Deleted Then
                        oRowConceptosEconomicos = dtConceptosEconomicos.NewRow()
                        ' Ids, delegations, the concept-type identifier and the entity type are
                        ' taken from the arguments and constants rather than from the minuta row;
                        ' only the concept, amounts, entities, description, status and IRPF id are
                        ' copied across.
                        oRowConceptosEconomicos(ID_EXPEDIENTE) = iIdExpediente
                        oRowConceptosEconomicos(ID_DOCUMENTO) = iIdDocumento
                        oRowConceptosEconomicos(ID_CONCEPTO) = oRowMinutas(ID_CONCEPTO)
                        oRowConceptosEconomicos(ID_TIPO_CONCEPTO) = oRowMinutas(ID_TIPO_CONCEPTO)
                        oRowConceptosEconomicos(ID_ENTIDAD_EMISORA) = oRowMinutas(ID_ENTIDAD_EMISORA)
                        oRowConceptosEconomicos(ID_ENTIDAD_DESTINO) = oRowMinutas(ID_ENTIDAD_DESTINO)
                        oRowConceptosEconomicos(DESCRIPCION) = oRowMinutas(DESCRIPCION)
                        oRowConceptosEconomicos(IMPORTE) = oRowMinutas(IMPORTE)
                        oRowConceptosEconomicos(IMPORTEIRPF) = oRowMinutas(IMPORTEIRPF)
                        oRowConceptosEconomicos(IVA) = oRowMinutas(IVA)
                        'Si venimos de la pantalla anterior ( que no guarda el estatus ) ó es de estatus P lo pasamos a A, en otro caso pues tendra
                        'estatus A
                        If oRowMinutas(ESTATUS_CONCEPTO) Is DBNull.Value OrElse _
                            oRowMinutas(ESTATUS_CONCEPTO) = "" OrElse _
                            oRowMinutas(ESTATUS_CONCEPTO) = "P" Then
                            oRowConceptosEconomicos(ESTATUS_CONCEPTO) = "A"
                        Else
                            oRowConceptosEconomicos(ESTATUS_CONCEPTO) = oRowMinutas(ESTATUS_CONCEPTO)
                        End If
                        ' Each copied row gets the current server time at the moment it is copied,
                        ' so the stored date marks this save, not when the minuta was first
                        ' entered.
                        oRowConceptosEconomicos(FECHA) = Now
                        ' Both the concept delegation and the economic delegation columns take the
                        ' processing delegation passed in; the document's economic delegation does
                        ' not reach these rows.
                        oRowConceptosEconomicos(ID_DELEGACION_CONCEPTO) = iIdDelegacionTramite
                        oRowConceptosEconomicos(ID_DELEGACION_ECONOMICA) = iIdDelegacionTramite
                        ' Every copied row is tagged with the minuta concept type and the
                        ' colegiado entity type, whatever the input row holds.
                        oRowConceptosEconomicos(IDENTIFICADOR) = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.Minutas
                        oRowConceptosEconomicos(ID_IRPF) = oRowMinutas(ID_IRPF)
                        oRowConceptosEconomicos(TIPO_ENTIDAD_PARA_NAVISION) = ComponentesDeServidor.Constantes.TiposEntidadesParaNavision.Colegiado
                        dtConceptosEconomicos.Rows.Add(oRowConceptosEconomicos)
                    End If
                Next
            End If
            Return dtConceptosEconomicos


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            If Not tran Is Nothing Then
                tran.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Generates and stores a document's automatic economic concepts. It builds a fresh working
    ''' DataSet holding the concepts table and loads the generation info into the instance fields.
    ''' It then generates the discounts and fills the additional-info table. Finally it hands both
    ''' tables to ResumenesEconomicos to save the calculated concepts, and only after that are the
    ''' minuta codes generated.
    ''' </summary>
    Public Function dSetGeneraOperacionesEconomicasDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As DataSet
        Dim oResumenesEconomicos As ResumenesEconomicos
        Dim oNavision As Navision
        Try

            ' The working DataSets are created and filled before any generation helper runs on
            ' this instance; they are cleared again in Finally.
            m_dSetConceptosEconomicosDocumento = New DataSet()
            'Creamos la tabla de conceptos economicos
            m_dSetConceptosEconomicosDocumento.Tables.Add(CreaTablaConceptos())
            'Obtenemos toda la información necesaria para trabajar con los conceptos economicos del documento
            m_dSetConceptosEconomicosGeneracionInfo = dSetGetConceptosEconomicosGeneracionInfo(iIdExpediente, iIdDocumento)

            oResumenesEconomicos = New ResumenesEconomicos()
            'Generamos todos los descuentos que se deben aplicar sobre el documento
            GeneraDescuentosEconomicosDocumento(iIdExpediente, iIdDocumento, sUsuario)

            'Recuperamos la información adicional que necesitamos que se muestre en los resumenes economicos.
            'Actualizamos la tabla que muestra las operaciones economicas calculables de la tabla que muestra las operaciones economicas editables.
            Dim oTable As DataTable = RellenaTablaInfoAdicional()
            ' The concepts table passed here is the one created at the start of this call; the
            ' minuta codes on the next line are generated only after these calculated concepts are
            ' saved.
            oResumenesEconomicos.ActualizaConceptosEconomicosCalculadosDocumento(iIdExpediente, iIdDocumento, m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO), oTable, sUsuario)
            oResumenesEconomicos.GeneraCodigosMinutasDocumento(iIdExpediente, iIdDocumento, sUsuario)
            ' The field is replaced with the freshly read DataSet. Return evaluates it before
            ' Finally clears the field, so the caller still receives the DataSet.
            m_dSetConceptosEconomicosDocumento = dSetGetConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, False, False, "")

            Return m_dSetConceptosEconomicosDocumento

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oResumenesEconomicos = Nothing
            oNavision = Nothing
            m_dSetConceptosEconomicosDocumento = Nothing
            m_dSetConceptosEconomicosGeneracionInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Previews the automatic minutas for the given real fees and the edited colegiados and
    ''' encargantes. It sets up the same working state as generation, records the ids, generates the
    ''' minutas into the working concepts table and returns that table reshaped by
    ''' CreaYRellenaTablaMinutasInfo. No ResumenesEconomicos save is called on this path.
    ''' </summary>
    Public Function dSetPrevisualizaMinutasAutomaticas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                       ByVal dHonorariosReales As Double, ByVal dTableColegiados As DataTable, _
                                                       ByVal dTableEncargantes As DataTable, ByVal sUsuario As String) As DataTable
        Dim oResumenesEconomicos As ResumenesEconomicos
        Try
            m_dSetConceptosEconomicosDocumento = New DataSet()
            'Creamos la tabla de conceptos economicos
            m_dSetConceptosEconomicosDocumento.Tables.Add(CreaTablaConceptos())
            'Obtenemos toda la información necesaria para trabajar con los conceptos economicos del documento
            m_dSetConceptosEconomicosGeneracionInfo = dSetGetConceptosEconomicosGeneracionInfo(iIdExpediente, iIdDocumento)
            'Guardamos el identificador del expediente y del documento
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            GetCodigoDocumento(iIdExpediente, iIdDocumento)
            'Generamos las minutas que se deben aplicar sobre el documento
            GeneraMinutasAutomaticasDocumento(dHonorariosReales, dTableColegiados, dTableEncargantes)

            ' The preview table is built while the working fields still exist; Return evaluates
            ' its expression before Finally sets them to Nothing.
            Return CreaYRellenaTablaMinutasInfo(m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oResumenesEconomicos = Nothing
            m_dSetConceptosEconomicosDocumento = Nothing
            m_dSetConceptosEconomicosGeneracionInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Workflow entry point. It resolves the document from the workflow object id and generates
    ''' concepts only when that document has no automatic concepts yet, so repeated calls for the
    ''' same document do not generate them twice. When no document matches, or automatic concepts
    ''' already exist, execution leaves the Try without a Return and the function returns Nothing.
    ''' </summary>
    Public Function dSetGeneraOperacionesEconomicasDocumento(ByVal iIdObjetoWorkflow As Integer, ByVal sUsuario As String) As DataSet
        Dim dtsResult As DataSet
        Dim cmdSelectDocumentoDeWorkflow As IDbCommand
        Dim cmdSelectConceptosEconomicosAutomaticos As IDbCommand
        Dim iExpediente As Integer
        Dim iDocumento As Integer


        Try
            dtsResult = New DataSet()

            cmdSelectDocumentoDeWorkflow = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(cmdSelectDocumentoDeWorkflow, dtsResult, "InfoFromWorkflow")
            If dtsResult.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                ' Tables(0) is the InfoFromWorkflow table because dtsResult was created empty just
                ' before that load; only the first matching row is used.
                iExpediente = dtsResult.Tables(0).Rows(0)("id_expediente")
                iDocumento = dtsResult.Tables(0).Rows(0)("id_documento")
                'Comprobamos si dado el documento se han generado ya conceptos economicos.
                cmdSelectConceptosEconomicosAutomaticos = Consultas.dbCmdSelectDocumentoConceptosEconomicos(iExpediente, iDocumento, True, False, "")
                ' The check query loads into the same DataSet under its own table name, and only
                ' that table's row count is inspected.
                Database.Item("DBCentral").GetDataSetFromQuery(cmdSelectConceptosEconomicosAutomaticos, dtsResult, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)
                'Si no se han calculado generamos las operaciones economicas.
                If dtsResult.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS).Rows.Count = 0 Then
                    ' The document overload builds and clears its own working state, and its
                    ' DataSet is returned to the caller unchanged.
                    Return dSetGeneraOperacionesEconomicasDocumento(iExpediente, iDocumento, sUsuario)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dtsResult = Nothing
            cmdSelectDocumentoDeWorkflow = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes each colegiado row's percentage, collection type, IRPF id, channel and review text
    ''' inside one DBCentral transaction. A Nothing table does nothing at all. Otherwise all rows
    ''' commit together, and any failure rolls back every row before rethrowing. The transaction and
    ''' its connection are closed in Finally only when a transaction was actually opened.
    ''' </summary>
    Private Sub ActualizarConceptosEconomicosInfoColegiados(ByVal dTableColegiados As DataTable, ByVal sUsuario As String)
        Dim i As Integer
        Dim tran As IDbTransaction = Nothing
        Dim conn As IDbConnection = Nothing
        Dim oRowConcepto As DataRow
        Dim oCmd As IDbCommand
        Try
            If Not dTableColegiados Is Nothing Then
                'Abrimos la transacción
                tran = Database.Item("DBCentral").OpenTransaction()
                'Capturamos la conexión que vamos a usar para hacer las otras consultas
                conn = tran.Connection

                For i = 0 To (dTableColegiados.Rows.Count - 1)
                    oRowConcepto = dTableColegiados.Rows(i)
                    ' A null channel is sent as 1 and a null review text as Nothing. IIf evaluates
                    ' both branches every time, which only reads the column here, so both branches
                    ' are harmless.
                    oCmd = Consultas.dbCmdUpdateConceptoEconomicosInfoColegiados(oRowConcepto(ID_EXPEDIENTE),
                                            oRowConcepto(ID_DOCUMENTO), oRowConcepto(ID_COLEGIADO),
                                            oRowConcepto(PORCENTAJE_COLEGIADO), oRowConcepto(ID_GESTION_COBRO),
                                            oRowConcepto(ID_IRPF), IIf(oRowConcepto(ID_CANAL) Is DBNull.Value, 1, oRowConcepto(ID_CANAL)),
                                            IIf(oRowConcepto(RESENA) Is DBNull.Value, Nothing, oRowConcepto(RESENA)), sUsuario)
                    ' Attaching the command to the open transaction makes it run on that
                    ' transaction's connection and fall under the single commit or rollback.
                    oCmd.Transaction = tran
                    Database.Item("DBCentral").ExecuteQuery(oCmd)
                Next
                'Hacemos commit de la transacción
                tran.Commit()
            End If
        Catch ex As LogSavedException
            If Not tran Is Nothing Then
                tran.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If Not tran Is Nothing Then
                tran.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oCmd = Nothing
            If tran IsNot Nothing Then
                'Cerramos la transacción
                Database.Item("DBCentral").CloseTransaction(tran)
                Database.Item("DBCentral").CloseConnection(conn)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same single-transaction pattern as the colegiado update, for each encargante's
    ''' percentage and IRPF. Rows are edited in place: a DBNull IRPF is overwritten in the caller's
    ''' DataTable with ID_PORCENTAJE_IRPF_CERO, and an Unchanged row becomes Modified. For example,
    ''' a row arriving with a null IRPF leaves holding 0, and later steps in
    ''' ActualizarConceptosEconomicosInfo see that value.
    ''' </summary>
    Private Sub ActualizarConceptosEconomicosInfoEncargantes(ByVal dTableEncargantes As DataTable, ByVal sUsuario As String)
        Dim i As Integer
        Dim tran As IDbTransaction = Nothing
        Dim conn As IDbConnection = Nothing
        Dim oRowConcepto As DataRow
        Dim oCmd As IDbCommand
        Try
            If Not dTableEncargantes Is Nothing Then
                'Abrimos la transacción
                tran = Database.Item("DBCentral").OpenTransaction()
                'Capturamos la conexión que vamos a usar para hacer las otras consultas
                conn = tran.Connection

                For i = 0 To (dTableEncargantes.Rows.Count - 1)
                    oRowConcepto = dTableEncargantes.Rows(i)
                    'Si el encargante no tiene porcentaje de IRPF asignado, se pone a cero
                    If IsDBNull(oRowConcepto(IRPF)) Then
                        oRowConcepto(IRPF) = ID_PORCENTAJE_IRPF_CERO
                    End If
                    'Actualizamos la información de los encargantes.
                    oCmd = Consultas.dbCmdUpdateConceptoEconomicosInfoEncargantes(oRowConcepto(ID_EXPEDIENTE),
                                            oRowConcepto(ID_DOCUMENTO), oRowConcepto(ID_ENCARGANTE),
                                            oRowConcepto(PORCENTAJE_ENCARGANTE), oRowConcepto(IRPF), sUsuario)
                    oCmd.Transaction = tran
                    Database.Item("DBCentral").ExecuteQuery(oCmd)
                Next
                'Hacemos commit de la transacción
                tran.Commit()
            End If

        Catch ex As LogSavedException
            If Not tran Is Nothing Then
                tran.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If Not tran Is Nothing Then
                tran.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If tran IsNot Nothing Then
                'Cerramos la transacción
                Database.Item("DBCentral").CloseTransaction(tran)
                Database.Item("DBCentral").CloseConnection(conn)
            End If
            oCmd = Nothing
        End Try
    End Sub

    'Actualizamos el campo tipo de gestión de cobro en la tabla de documento colegiados.
    'Capturamos aquellos colegiados sobre los que se deben generar minutas.
    'Los que no, se les asigna el valor 1

    Private Sub ActualizarTipoGestionCobroColegiadoEnDocumento(ByVal dTableColegiados As DataTable, ByVal dTableMinutas As DataTable, ByVal sUsuario As String)
        ' Sets each colegiado's collection type on the document: 2 when some minuta row has that
        ' colegiado's id_entidad as its emitting entity, 1 otherwise. For example, a colegiado
        ' with id_entidad 57 gets 2 if a minuta has id_entidad_emisora 57, and 1 if none does. The
        ' updates run one by one without a transaction, so each is stored as soon as it executes.
        Dim oCmd As System.Data.IDbCommand
        Try
            'Si hay minutas distinta de null hay que mirar varias cosas, en otro caso todos son colegiados con gestion de cobro general.
            Dim iIndice As Integer
            Dim iTipoGestion As Integer
            ' The filter is built by appending the id_entidad value to "id_entidad_emisora=".
            ' Select with only a filter looks at current rows, so a minuta deleted in the grid no
            ' longer counts.
            For iIndice = 0 To (dTableColegiados.Rows.Count - 1)
                'Comprobamos si el colegiado tiene una minuta asociada
                If dTableMinutas.Select("id_entidad_emisora=" & dTableColegiados.Rows(iIndice)("id_entidad")).GetLength(0) > 0 Then
                    iTipoGestion = 2
                Else
                    iTipoGestion = 1
                End If
                ' Columns are named here in lowercase; DataRow lookup by name falls back to a
                ' case-insensitive match, so "id_colegiado" still finds a column named
                ' Id_Colegiado.
                oCmd = Consultas.dbCmdUpdateGestionCobroColegiadoEnDocumento(dTableColegiados.Rows(iIndice)("id_colegiado"), _
                                                                            dTableColegiados.Rows(iIndice)("id_Expediente"), _
                                                                            dTableColegiados.Rows(iIndice)("id_Documento"), _
                                                                            iTipoGestion, _
                                                                            sUsuario)
                Database.Item("DBCentral").ExecuteQuery(oCmd)
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oCmd = Nothing
        End Try
    End Sub



End Class
