Imports System.IO
Imports System.Web
Imports iTextSharp.text.pdf
Imports SolteVan.ComponentesDeServidor.Extraccion
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Reports
Imports Generic.Resources
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Collections.Generic
Imports ZipForge
Imports System.Linq
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
Imports System.Web.Extensions


Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable
#Region " Constantes "

#End Region

#Region " Nuevo Expediente"


    ''' Metodo que inserta un nuevo expediente en el sistema.
    '''     Lista de parametros
    '''      @sCodigoExpediente            Cadena con codigo de expediente
    '''      @sCodigoExpedienteEstudio     Cadena con codigo de expediente de estudio(si viene vacio, significa que no es expediente de estudio)
    '''      @iIdClaseEncargo              Identificador de la clase de encargo a la que esta asignado el expediente
    '''      @iIdTrabajo                   Trabajo profesional al que pertenece el expediente
    '''      @iIdEstatus                   Identificador del Estatus del expediente
    '''      @dtFechaEntrada               Fecha de entrada del expediente
    '''      @sTitulo                      Cadena con el titulo del expediente
    '''      @sObservaciones               Cadena con el Observaciones del expediente
    '''      @iIdTipoEncargante            Identificador del tipo de encargante que lo solicita
    '''      @iIdTarifa                    Identificador de la tarifa asociada al expediente
    '''      @iIdTipolocia                 Identificador del tipo de Tipología del expediente
    '''      @dTableAtributos              Tabla con los diferentes atributos del expediente
    '''      @oAuditValues                 array con los valores del audit
    '''    Valores devueltos
    '''      Identificador del nuevo expediente introducido.
    Public Function InsertExpediente(ByVal sCodigoExpediente As String, _
                                      ByVal sCodigoExpedienteEstudio As String, _
                                      ByVal iIdClaseEncargo As Int32, _
                                      ByVal iIdTrabajo As Number, _
                                      ByVal iIdEstatus As Int32, _
                                      ByVal dtFechaEntrada As Date, _
                                      ByVal dtFechaCierre As Date, _
                                      ByVal sTitulo As String, _
                                      ByVal sObservaciones As String, _
                                      ByVal iIdTipoEncargante As String, _
                                      ByVal iIdTarifa As Int32, _
                                      ByVal iIdTipologia As Int32, _
                                      ByVal dTableAtributos As DataTable, _
                                      ByVal oAuditValues() As Object) As Int32

        Try

            ' This calls the full overload directly with entity 0 and an empty antecedent code. As
            ' in the antecedent overload, the archive code defaults to the general code outside
            ' TORNERA and to an empty string inside it.
            Return InsertExpediente(sCodigoExpediente, sCodigoExpedienteEstudio, iIdClaseEncargo, iIdTrabajo, iIdEstatus, dtFechaEntrada, dtFechaCierre, _
                                    sTitulo, sObservaciones, iIdTipoEncargante, iIdTarifa, iIdTipologia, dTableAtributos, 0, "", IIf(Not Constantes.TORNERA, sCodigoExpediente, ""), oAuditValues)

        Catch ex As LogSavedException

            ' A LogSavedException has already been logged, so it is rethrown as is. Other
            ' exceptions are logged once and replaced by LogSavedException, and every public
            ' method here follows this pattern.
            Throw ex

        Catch exExcep As Exception

            LogServer.SaveErrorInLogFile(exExcep)

            Throw New LogSavedException

        Finally

        End Try

    End Function

    ' con codigo de antecedentes
    Public Function InsertExpediente(ByVal sCodigoExpediente As String, _
                                      ByVal sCodigoExpedienteEstudio As String, _
                                      ByVal iIdClaseEncargo As Int32, _
                                      ByVal iIdTrabajo As Number, _
                                      ByVal iIdEstatus As Int32, _
                                      ByVal dtFechaEntrada As Date, _
                                      ByVal dtFechaCierre As Date, _
                                      ByVal sTitulo As String, _
                                      ByVal sObservaciones As String, _
                                      ByVal iIdTipoEncargante As String, _
                                      ByVal iIdTarifa As Int32, _
                                      ByVal iIdTipologia As Int32, _
                                      ByVal dTableAtributos As DataTable, _
                                      ByVal iIdEntidadAlmacen As Integer, _
                                      ByVal sCodigoAntecedente As String, _
                                      ByVal oAuditValues() As Object) As Int32

        Try

            ' Outside TORNERA the archive code defaults to the general code, and inside
            ' it to an empty string. IIf evaluates both branches, which is harmless with these
            ' plain values.
            Return InsertExpediente(sCodigoExpediente, sCodigoExpedienteEstudio, iIdClaseEncargo, iIdTrabajo, iIdEstatus, dtFechaEntrada, dtFechaCierre, _
                                    sTitulo, sObservaciones, iIdTipoEncargante, iIdTarifa, iIdTipologia, dTableAtributos, iIdEntidadAlmacen, sCodigoAntecedente, _
                                    IIf(Not Constantes.TORNERA, sCodigoExpediente, ""), oAuditValues)

        Catch ex As LogSavedException

            Throw ex

        Catch exExcep As Exception

            LogServer.SaveErrorInLogFile(exExcep)

            Throw New LogSavedException

        Finally

        End Try

    End Function

    'con codigo de archivo
    Public Function InsertExpediente(ByVal sCodigoExpediente As String, _
                                     ByVal sCodigoExpedienteEstudio As String, _
                                     ByVal iIdClaseEncargo As Int32, _
                                     ByVal iIdTrabajo As Number, _
                                     ByVal iIdEstatus As Int32, _
                                     ByVal dtFechaEntrada As Date, _
                                     ByVal dtFechaCierre As Date, _
                                     ByVal sTitulo As String, _
                                     ByVal sObservaciones As String, _
                                     ByVal iIdTipoEncargante As String, _
                                     ByVal iIdTarifa As Int32, _
                                     ByVal iIdTipologia As Int32, _
                                     ByVal dTableAtributos As DataTable, _
                                     ByVal iIdEntidadAlmacen As Integer, _
                                     ByVal sCodigoAntecedente As String, _
                                     ByVal sCodigoExpedienteArchivo As String, _
                                     ByVal oAuditValues() As Object) As Int32

        Dim dbCmdInsert As IDbCommand

        Dim dbCmdRelacionTarifas As IDbCommand
        Dim dbCmdAtributosTipologia As IDbCommand
        Dim dbCmdAtributos() As IDbCommand
        Dim iCtdadAtributos As Int32
        Dim iIdExpediente As Int32
        Dim iIdExpedienteTarifa As Int32
        Dim iIdDelegacion As Integer


        ' Recuperamos el Id de la clave primaria
        Try
            ' The array has one slot per attribute plus three: header insert, fee link and type
            ' link. With 4 attribute rows the upper bound is 2 + 4 + 1 - 1 = 6, so seven commands
            ' sit at indexes 0 to 6.
            ReDim dbCmdAtributos(2 + (dTableAtributos.Rows.Count) + 1 - 1)

            ' Both ids are taken before any command is built, because the header insert carries
            ' both of them and the links and attributes carry the file id.
            iIdExpediente = Database.DBCentral.Sequences.GetNextSequence(3)

            iIdExpedienteTarifa = Database.DBCentral.Sequences.GetNextSequence(25)

            ' Insertamos en la tabla
            If Not Constantes.TORNERA AndAlso iIdDelegacion <> System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital") Then
                ' The cutoff year is compared with the current clock year, not with
                ' dtFechaEntrada. From that year on, the two-character delegation prefix comes
                ' from the archive code, and before it from the general code. With a cutoff of
                ' 2020 and a run in 2021, the archive code's first two characters are used.
                If Date.Now.Year >= CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("AnoEntradaNuevoCodigoExpediente")) Then
                    iIdDelegacion = Database.DBCentral.GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(sCodigoExpedienteArchivo.Substring(0, 2)))
                Else
                    iIdDelegacion = Database.DBCentral.GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(sCodigoExpediente.Substring(0, 2)))
                End If
                ' The codes the caller passed in are replaced here by codes generated from the
                ' entry date and delegation. A code shorter than two characters makes Substring
                ' throw, and that is logged and surfaced as LogSavedException.
                sCodigoExpediente = Me.GetCodigoGeneralNuevoExpediente(dtFechaEntrada, iIdDelegacion, True)
                sCodigoExpedienteArchivo = Me.GetCodigoArchivoNuevoExpediente(dtFechaEntrada, iIdDelegacion)
            End If

            dbCmdInsert = Consultas.dbCmdInsertExpedientes(iIdExpediente, sCodigoExpediente, sCodigoExpedienteEstudio, iIdClaseEncargo, iIdTrabajo, iIdEstatus, dtFechaEntrada, _
                                 dtFechaCierre, sTitulo, sObservaciones, iIdTipoEncargante, iIdExpedienteTarifa, iIdEntidadAlmacen, sCodigoAntecedente, sCodigoExpedienteArchivo, oAuditValues)
            ' The header goes first. The fee, type and attribute commands all refer to its id.
            dbCmdAtributos(0) = dbCmdInsert


            ' Relacionamos el expediente con la tarifa asociada
            dbCmdRelacionTarifas = Consultas.dbCmdInsertExpedientesTarifas(iIdExpediente, iIdTarifa, oAuditValues)
            dbCmdAtributos(1) = dbCmdRelacionTarifas

            ' Relacionamos el expediente con la tipología asociada
            dbCmdAtributosTipologia = Consultas.dbCmdInsertExpedientesTipologias(iIdExpediente, iIdTipologia, 1, oAuditValues)
            dbCmdAtributos(2) = dbCmdAtributosTipologia

            ' Insertamos sus atributos
            For iCtdadAtributos = 0 To dTableAtributos.Rows.Count - 1
                ' Recogemos las sentencias que hemos de ejecutar del DataTable de atributos
                dbCmdAtributos(3 + iCtdadAtributos) = Consultas.dbCmdInsertAtributosExpediente(iIdExpediente, dTableAtributos.Rows(iCtdadAtributos).Item("id_Atributo"), dTableAtributos.Rows(iCtdadAtributos).Item("valor"), oAuditValues)
            Next

            ' The header, fee link, type link and attributes are sent as one transaction, so they
            ' are written together or not at all.
            Database.DBCentral.ExecuteTransaction(dbCmdAtributos)

            Return iIdExpediente

        Catch ex As LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)
            Throw New LogSavedException

        Finally
            If Not dbCmdInsert Is Nothing Then
                dbCmdInsert.Dispose()
                dbCmdInsert = Nothing
            End If

        End Try

    End Function

#End Region

#Region " Get Expediente"

    ''' Función que trae los datos relativos a un expediente
    '''     Lista de parámetros
    '''      @iIdExpediente        identificador del expediente a recuperar
    '''        @iIdioma                Identificador del Idioma
    '''        @sUsuario                Usuario
    '''    Valores devueltos
    '''      @dsResultado          DataSet con el resultado de búsqueda
    Public Function GetExpediente(ByVal iIdExpediente As Int32, ByVal iIdioma As Int32, ByVal sUsuario As String) As DataSet

        Dim dbCommand As IDbCommand
        Dim dbCommandColegiados As IDbCommand
        Dim dbCommandEncargantes As IDbCommand
        Dim dbCmdAtributosExpediente As IDbCommand
        Dim dbCmdTrabajoProfesional As IDbCommand
        Dim dbCmdAtributosDeExpediente As IDbCommand
        Dim dbCmdTrabajos As IDbCommand
        Dim dbCmdCarpetasDeExpediente As IDbCommand
        Dim dbCmdExpedientesRelacionados As IDbCommand
        Dim dtsresultado As DataSet

        Dim oDocumento As New Documento
        Dim sPath As String
        Dim m_oResumenEconomico As GestionEconomica.ResumenesEconomicos
        Dim dTableConceptosProvisionales As DataTable
        Dim sNuevoDocumento As String


        Try

            dtsresultado = New DataSet

            ' Recuperamos la información del expediente
            dbCommand = Consultas.dbCmdSelectExpedientes(iIdExpediente)

            ' This query must fill the Expediente table first. The document count below reads its
            ' Rows(0).
            Database.DBCentral.GetDataSetFromQuery(dbCommand, dtsresultado, TABLA_EXPEDIENTE)

            ' Recuperamos la información de los colegiados de un expediente
            dbCommandColegiados = Consultas.dbCmdSelectColegiadosDeExpediente(iIdExpediente)

            Database.DBCentral.GetDataSetFromQuery(dbCommandColegiados, dtsresultado, TABLA_COLEGIADOS)

            oDocumento.PreparaTablaConFuncionesDeColegiadoEnExpediente(Nothing, dtsresultado.Tables(TABLA_COLEGIADOS))

            ' Recuperamos la información del encargante del expediente
            dbCommandEncargantes = Consultas.dbCmdSelectEncargantesDeExpediente(iIdExpediente)
            Database.DBCentral.GetDataSetFromQuery(dbCommandEncargantes, dtsresultado, TABLA_ENCARGANTES)

            Dim dTableEncargantesDeExpediente As DataTable
            ' The rows are copied and the table is emptied, then each id_entidad is added back
            ' only once, keeping the first row. Rows with ids 5, 5, 8 come back as 5, 8.
            dTableEncargantesDeExpediente = dtsresultado.Tables(TABLA_ENCARGANTES).Copy
            ' con este borrado y el recorrido del dTableEncargantes, evitamos tener repetidos a los encargantes
            dtsresultado.Tables(TABLA_ENCARGANTES).Clear()

            Dim oRowEncargante As DataRow
            For Each oRowEncargante In dTableEncargantesDeExpediente.Rows

                'solo se insertan encargantes que no haya en la tabla
                If dtsresultado.Tables(TABLA_ENCARGANTES).Select("id_entidad=" & oRowEncargante("id_entidad")).Length = 0 Then
                    dtsresultado.Tables(TABLA_ENCARGANTES).NewRow()

                    dtsresultado.Tables(TABLA_ENCARGANTES).Rows.Add(oRowEncargante.ItemArray)
                End If
            Next

            ' This marks the re-added rows as unchanged, so the table reads as fresh query data
            ' rather than pending inserts.
            dtsresultado.Tables(TABLA_ENCARGANTES).AcceptChanges()

            ' A DataTable can belong to only one DataSet, so the table from
            ' GetDocumentosDeExpediente is copied before it is added. The same holds for the Fases
            ' and ConceptosPendientes tables.
            dtsresultado.Tables.Add(GetDocumentosDeExpediente(iIdExpediente).Copy)

            ' Recuperamos la información de los atributos de un expediente
            dbCmdAtributosDeExpediente = Consultas.dbCmdSelectAtributosDeExpediente(iIdExpediente, iIdioma)
            Database.DBCentral.GetDataSetFromQuery(dbCmdAtributosDeExpediente, dtsresultado, TABLA_ATRIBUTOS)
            If dtsresultado.Tables(TABLA_ATRIBUTOS).Rows.Count = 0 Then

                ' The empty attributes are written to the database, but the Atributos table
                ' returned by this call stays empty because it is not re-read. They show up on the
                ' next call.
                Me.InsertarAtributosDeExpedienteVacios(iIdExpediente, sUsuario)

            End If

            ' Recuperamos las carpetas del expediente
            dbCmdCarpetasDeExpediente = Consultas.dbCmdSelectCarpetasDeExpediente(iIdExpediente)
            Database.DBCentral.GetDataSetFromQuery(dbCmdCarpetasDeExpediente, dtsresultado, TABLA_CARPETAS)

            GetDireccionesExpediente(iIdExpediente, dtsresultado, iIdioma)

            dbCmdExpedientesRelacionados = Consultas.dbCmdSelectExpedientesRelacionados(iIdExpediente, iIdioma)
            Database.DBCentral.GetDataSetFromQuery(dbCmdExpedientesRelacionados, dtsresultado, TABLA_EXPEDIENTES_RELACIONADOS)

            dtsresultado.Tables.Add(Me.ObtenerFasesDeDocumentos(iIdExpediente, iIdioma).Tables(TABLA_FASES).Copy)

            If Not Constantes.TORNERA Then

                ' Any failure of the economic summary is swallowed, so the ConceptosPendientes
                ' table can be missing from the result. Callers must check for it.
                Try
                    m_oResumenEconomico = New GestionEconomica.ResumenesEconomicos()
                    dTableConceptosProvisionales = m_oResumenEconomico.dTableGetConceptosEconomicosProvisionalesDocumentoNav(iIdExpediente, -1, False, Nothing).Copy
                    dTableConceptosProvisionales.TableName = "ConceptosPendientes"
                    dtsresultado.Tables.Add(dTableConceptosProvisionales)
                Catch ex As Exception
                    '   KO:  a las agencias no les sale esto
                End Try

            End If

            ' agregamos el tema del numero de documentos del expediente
            Try

                If Not Constantes.TORNERA Then
                    Dim oDocumentoDeExpediente As New Entidad
                    ' The column is added before Rows(0) is read. If the Expediente table has no
                    ' row, the error is swallowed and the column stays with no row to hold it. The
                    ' value stays "0" when the folder is missing.
                    dtsresultado.Tables(TABLA_EXPEDIENTE).Columns.Add("DocumentacionNumero", Type.GetType("System.String"))
                    dtsresultado.Tables(TABLA_EXPEDIENTE).Rows(0)("DocumentacionNumero") = "0"
                    sNuevoDocumento = dtsresultado.Tables(TABLA_EXPEDIENTE).Rows(0)("expediente_codigo")
                    sPath = oDocumentoDeExpediente.GetPathConfig("DocumentacionDocumentos") & "\" & sNuevoDocumento
                    If Directory.Exists(sPath) Then
                        ' Only files directly in the folder named after expediente_codigo are
                        ' counted, not those in subfolders.
                        dtsresultado.Tables(TABLA_EXPEDIENTE).Rows(0)("DocumentacionNumero") = Directory.GetFiles(sPath).GetLength(0)
                    End If
                End If

            Catch ex As Exception

            End Try


            ' NUEVO CODIGO PARA LA TRAZA DEL STV
            If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then

                ' This builds a parenthesised id list for the related-files query. Related ids 10
                ' and 12 give "(10, 12)". It is only built when at least one related row exists,
                ' so "()" never reaches the query.
                Dim sIdExped As String = "("
                dbCmdTrabajos = Consultas.dbCmdSelectTrabajoProfesionalExpediente(iIdExpediente)
                Database.DBCentral.GetDataSetFromQuery(dbCmdTrabajos, dtsresultado, "Trabajos_Profesionales_Expedientes")

                If Not dtsresultado.Tables(TABLA_EXPEDIENTES_RELACIONADOS) Is Nothing AndAlso dtsresultado.Tables(TABLA_EXPEDIENTES_RELACIONADOS).Rows.Count > 0 Then
                    Dim oFilas As DataRow
                    For Each oFilas In dtsresultado.Tables(TABLA_EXPEDIENTES_RELACIONADOS).Rows
                        sIdExped = sIdExped & oFilas.Item(ID_EXPEDIENTE) & ", "
                    Next
                    ' This cuts the trailing ", " left by the loop before closing the list.
                    sIdExped = sIdExped.Substring(0, sIdExped.LastIndexOf(", ")) & ")"

                    dbCmdTrabajos = Consultas.dbCmdSelectTrabajosProfesionalesExpedientes(sIdExped)
                    Database.DBCentral.GetDataSetFromQuery(dbCmdTrabajos, dtsresultado, "Trabajos_Profesionales_Expedientes_Relacionados")
                End If

                ' OBTENEMOS LA INFORMACION DE LOS EXPEDIENTES PROPIETARIOS
                If Utilidades.esTorneRaWeb() Then
                    dbCmdTrabajos = Consultas.dbCmdSelectExpedientePropietario(iIdExpediente, 0)
                    Database.DBCentral.GetDataSetFromQuery(dbCmdTrabajos, dtsresultado, "Expedientes_Propietarios")
                End If


            End If

            ' The purge tables exist in the result only outside TORNERA.
            If Not Constantes.TORNERA Then
                ' OBTENEMOS LOS EXPEDIENTES PRESELECCIONADOS PARA EXPURGO
                dbCmdTrabajos = Consultas.dbCmdSelectExpedientesExpurgoSeleccionables(iIdExpediente)
                Database.DBCentral.GetDataSetFromQuery(dbCmdTrabajos, dtsresultado, "Expedientes_Expurgo_Seleccionables")

                ' OBTENEMOS LOS EXPEDIENTES SELECCIONADOS PARA EXPURGO
                dbCmdTrabajos = Consultas.dbCmdSelectExpedientesExpurgoSeleccionados(iIdExpediente)
                Database.DBCentral.GetDataSetFromQuery(dbCmdTrabajos, dtsresultado, "Expedientes_Expurgo_Seleccionados")
            End If

            Return dtsresultado

        Catch ex As LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)

            Throw New LogSavedException

        Finally

            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            If Not dbCommandColegiados Is Nothing Then
                dbCommandColegiados.Dispose()
                dbCommandColegiados = Nothing
            End If

            If Not dbCommandEncargantes Is Nothing Then
                dbCommandEncargantes.Dispose()
                dbCommandEncargantes = Nothing
            End If

            If Not dbCmdAtributosExpediente Is Nothing Then
                dbCmdAtributosExpediente.Dispose()
                dbCmdAtributosExpediente = Nothing
            End If

            If Not dbCmdTrabajoProfesional Is Nothing Then
                dbCmdTrabajoProfesional.Dispose()
                dbCmdTrabajoProfesional = Nothing
            End If

            m_oResumenEconomico = Nothing

        End Try

    End Function

    ''' <summary>
    ''' This returns the members of a file for order and incident books in the Colegiados table. It
    ''' uses the plain function preparation rather than the file-specific one used by GetExpediente.
    ''' </summary>
    Public Function GetColegiadosExpedienteParaLibrosOrdenesIncidencias(ByVal iIdExpediente As Integer) As DataSet
        Dim dbCommandColegiados As IDbCommand
        Dim m_dtsResultado As DataSet
        Dim oDocumento As New Documento

        Try
            ' Recuperamos la información de los colegiados de un expediente
            m_dtsResultado = New DataSet
            dbCommandColegiados = Consultas.dbCmdSelectColegiadosDeExpedienteParaLibrosOrdenesIncidencias(iIdExpediente)
            Database.DBCentral.GetDataSetFromQuery(dbCommandColegiados, m_dtsResultado, TABLA_COLEGIADOS)
            oDocumento.PreparaTablaConFuncionesDeColegiado(Nothing, m_dtsResultado.Tables(TABLA_COLEGIADOS))

        Catch ex As LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)

            Throw New LogSavedException

        Finally
            oDocumento = Nothing
        End Try

        Return m_dtsResultado
    End Function

    'OBJETIVO: Trae los datos relativos a un expediente
    'ENTRADA:
    'SALIDA: DataSet
    'NOTAS: unificamos la vista del expediente
    Public Function GetInfoExpediente(ByVal sCodigoExpediente As String, ByVal iIdioma As Int32) As DataSet
        Try
            Dim iExpediente As Integer
            Dim m_dtsResultado As DataSet

            ' The code is resolved to an id first. The full GetExpediente view is then returned,
            ' so both entry points give the same DataSet layout.
            iExpediente = Me.GetIdExpedienteCodigo(sCodigoExpediente)
            m_dtsResultado = New DataSet
            ' The fixed user "sa" is what GetExpediente passes on when it has to create empty
            ' attributes.
            m_dtsResultado = Me.GetExpediente(iExpediente, iIdioma, "sa")

            Return m_dtsResultado
        Catch ex As LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)

            Throw New LogSavedException

        End Try
    End Function


    ''' <summary>
    ''' This loads only what a clone needs: header, documents, attributes, folders and addresses.
    ''' Members, commissioning parties, related files and charges are not included, and no duplicate
    ''' filtering or document count is done.
    ''' </summary>
    Public Function GetExpedienteParaClonado(ByVal iIdExpediente As Int32, ByVal iIdioma As Int32) As DataSet

        Dim dbCommand As IDbCommand
        Dim dbCmdDocumentosDeExpediente As IDbCommand
        Dim dbCmdAtributosExpediente As IDbCommand
        Dim dbCmdCarpetasDeExpediente As IDbCommand
        Dim dbCmdDireccionesExpediente As IDbCommand

        Dim dtsresultado As DataSet

        Try

            dtsresultado = New DataSet

            ' Recuperamos la información del expediente
            dbCommand = Consultas.dbCmdSelectExpedientes(iIdExpediente)
            Database.DBCentral.GetDataSetFromQuery(dbCommand, dtsresultado, TABLA_EXPEDIENTE)

            'Recuperamos la información de los Documentos del expediente
            dbCmdDocumentosDeExpediente = Consultas.dbCmdSelectDocumentos(iIdExpediente)
            Database.DBCentral.GetDataSetFromQuery(dbCmdDocumentosDeExpediente, dtsresultado, TABLA_DOCUMENTOS)

            ' Recuperamos la información de los atributos de un expediente
            dbCmdAtributosExpediente = Consultas.dbCmdSelectAtributosDeExpediente(iIdExpediente, iIdioma)
            Database.DBCentral.GetDataSetFromQuery(dbCmdAtributosExpediente, dtsresultado, TABLA_ATRIBUTOS)

            'Recuperamos las carpetas del expediente
            dbCmdCarpetasDeExpediente = Consultas.dbCmdSelectCarpetasDeExpediente(iIdExpediente)
            Database.DBCentral.GetDataSetFromQuery(dbCmdCarpetasDeExpediente, dtsresultado, TABLA_CARPETAS)

            ' Recuperamos las direcciones del expediente
            dbCmdDireccionesExpediente = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDatosDomicilios(iIdExpediente)
            Database.DBCentral.GetDataSetFromQuery(dbCmdDireccionesExpediente, dtsresultado, TABLA_DIRECCIONES)

            Return dtsresultado

        Catch ex As LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)

            Throw New LogSavedException

        Finally

            If Not dbCommand Is Nothing Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            If Not dbCmdDocumentosDeExpediente Is Nothing Then
                dbCmdDocumentosDeExpediente.Dispose()
                dbCmdDocumentosDeExpediente = Nothing
            End If

            If Not dbCmdDocumentosDeExpediente Is Nothing Then
                dbCmdDocumentosDeExpediente.Dispose()
                dbCmdDocumentosDeExpediente = Nothing
            End If


            If Not dbCmdDireccionesExpediente Is Nothing Then
                dbCmdDireccionesExpediente.Dispose()
                dbCmdDireccionesExpediente = Nothing
            End If
        End Try

    End Function

    ''' Metodo que trae todos los encargantes relacionados con un expediente
    '''     Lista de parametros
    '''      @iIdExpediente    identificador del expediente
    '''    Valores devueltos
    '''      @sDataSet         DataSet con la informacion de los encargantes del expediente    

    Public Function GetExpedienteEncargantes(ByVal iIdExpediente As Int32) As DataSet

        Dim dbCmd As IDbCommand

        Dim dtsResultado As DataSet

        Try

            dtsResultado = New DataSet

            dbCmd = Consultas.dbCmdSelectEncargantesDeExpediente(iIdExpediente)

            Database.DBCentral.GetDataSetFromQuery(dbCmd, dtsResultado, TABLA_ENCARGANTES)

            Return dtsResultado

        Catch ex As LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)

            Throw New LogSavedException

        Finally

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

        End Try

    End Function

    'OBJETIVO: Guardar las superficies de un expediente
    'ENTRADA: iIdExpediente
    '         Planta              iIdDocumento
    '         Id_Tipo_Planta      iIdHistorico
    '         Id_Coeficiente_Uso_Ct
    '         Ct
    '         Id_Coeficiente_Uso_Cu
    '         Cu
    '         Numero_Plantas
    '         superficie
    '         iIdTipoSuperficie
    Public Sub GuardarSuperficieDeExpediente(ByRef dbTrans As IDbTransaction, ByVal iIdExpediente As Int32, ByVal iIdDocumento As Number, ByVal Planta As Int32, ByVal Id_Tipo_Planta As Int32, ByVal Id_Coeficiente_Uso_Ct As Int32, ByVal Ct As Number, ByVal Id_Coeficiente_Uso_Cu As Int32, ByVal Cu As Number, ByVal Numero_Plantas As Int32, ByVal Superficie As Number, ByVal iIdHistorico As Int32, ByVal iIdTipoSuperficie As Int32, ByVal oAuditValues() As Object)

        Dim sInsertIntoAudit As String ' Sentencia sql con los campos de auditoria dentro del Insert Into
        Dim sValuesInsertAudit As String

        Dim cmdInsertSupEpd As IDbCommand

        Dim iId_Superficie As Int32
        Dim oIConn As IDbConnection

        Try
            If Audit.IsAuditColumnsPresent Then
                sInsertIntoAudit = Audit.GetSqlInsertIntoStringForAuditColumns
                sValuesInsertAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            iId_Superficie = Database.DBCentral.Sequences.GetNextSequence(21)

            oIConn = dbTrans.Connection
            cmdInsertSupEpd = Consultas.dbCmdInsertSuperficieExpediente(iId_Superficie, iIdExpediente, iIdDocumento, Planta, Id_Tipo_Planta, Id_Coeficiente_Uso_Ct, Ct, Id_Coeficiente_Uso_Cu, Cu, Numero_Plantas, Superficie, iIdHistorico, iIdTipoSuperficie, oAuditValues)
            ' The command must be enlisted in dbTrans, or it would run outside the caller's
            ' transaction.
            cmdInsertSupEpd.Transaction = dbTrans

            Database.DBCentral.ExecuteQuery(cmdInsertSupEpd)

        Catch ex As LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)

            Throw New LogSavedException

        Finally

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' This returns the type id of a file, or -1 when the query yields DBNull.
    ''' </summary>
    Public Function DameTipologiaExpediente(ByVal iIdExpediente As Int32) As Int32

        Dim dbCmdTipologia As IDbCommand
        Dim oResult As Object
        Dim iResult As Int32

        Try

            dbCmdTipologia = Consultas.dbCmdSelectTipologiaExpediente(iIdExpediente)

            oResult = Database.DBCentral.GetScalarFromQuery(dbCmdTipologia)

            If oResult Is DBNull.Value Then
                iResult = -1
            Else
                iResult = CType(oResult, Int32)
            End If


        Catch ex As Generic.Log.LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)

            Throw New LogSavedException

        End Try

        Return iResult

    End Function

#Region "Actualizacion de Expedientes"

    ''' Metodo que Actualiza el encabezado de un expediente en el sistema.
    '''     Lista de parametros
    '''      @iIdExpediente                Identificador del expediente a actualizar
    '''      @iIdClaseEncargo              Identificador de la clase de encargo a la que esta asignado el expediente
    '''      @iIdTrabajo                   Trabajo profesional al que pertenece el expediente
    '''      @iIdEstatus                   Identificador del Estatus del expediente
    '''      @dtFechaEntrada               Fecha de entrada del expediente
    '''      @sTitulo                      Cadena con el titulo del expediente
    '''      @sObservaciones               Cadena con el Observaciones del expediente
    '''      @iIdTipoEncargante            Identificador del tipo de encargante que lo solicita
    '''      @iIdTarifa                    Identificador de la tarifa asociada al expediente
    '''      @iIdTipolocia                 Identificador del tipo de Tipología del expediente
    '''      @dTableAtributos              Tabla con los diferentes atributos del expediente
    '''      @oAuditValues                 array con los valores del audit
    Public Sub UpdateExpediente(ByVal iIdExpediente As Int32, _
                                ByVal sCodigoExpedienteEstudio As String, _
                                ByVal iIdClaseEncargo As Int32, _
                                ByVal iIdTrabajo As Number, _
                                ByVal iIdEstatus As Int32, _
                                ByVal dtFechaEntrada As Date, _
                                ByVal dtFechaCierre As Date, _
                                ByVal sTitulo As String, _
                                ByVal sObservaciones As String, _
                                ByVal iIdTipoEncargante As String, _
                                ByVal iIdTarifa As Int32, _
                                ByVal iIdTipologia As Int32, _
                                ByVal dTableAtributos As DataTable, _
                                ByVal oAuditValues() As Object)

        Try

            ' This forwards entity 0 and an empty antecedent code to the full update.
            UpdateExpediente(iIdExpediente, sCodigoExpedienteEstudio, iIdClaseEncargo, iIdTrabajo, iIdEstatus, dtFechaEntrada, dtFechaCierre, sTitulo, _
            sObservaciones, iIdTipoEncargante, iIdTarifa, iIdTipologia, dTableAtributos, 0, "", oAuditValues)

        Catch ex As LogSavedException

            Throw ex

        Catch exExcep As Exception

            LogServer.SaveErrorInLogFile(exExcep)

            Throw New LogSavedException

        Finally


        End Try

    End Sub

    ' con codigo de antecedentes
    Public Sub UpdateExpediente(ByVal iIdExpediente As Int32, _
                                ByVal sCodigoExpedienteEstudio As String, _
                                ByVal iIdClaseEncargo As Int32, _
                                ByVal iIdTrabajo As Number, _
                                ByVal iIdEstatus As Int32, _
                                ByVal dtFechaEntrada As Date, _
                                ByVal dtFechaCierre As Date, _
                                ByVal sTitulo As String, _
                                ByVal sObservaciones As String, _
                                ByVal iIdTipoEncargante As String, _
                                ByVal iIdTarifa As Int32, _
                                ByVal iIdTipologia As Int32, _
                                ByVal dTableAtributos As DataTable, _
                                ByVal iIdEntidadAlmacen As Integer, _
                                ByVal sCodigoAntecedente As String, _
                                ByVal oAuditValues() As Object)

        Dim dbCmdUpdate As IDbCommand
        Dim dbCmdRelacionTarifas As IDbCommand
        Dim dbCmdRelacionTipologias As IDbCommand
        Dim dbCmdAtributos() As IDbCommand
        Dim oRowAtributos As DataRow
        Dim oArrayListaDeComandos As ArrayList

        Try
            ' For this one id the whole update is skipped, with no error and nothing written.
            If iIdExpediente <> 719849 Then

                oArrayListaDeComandos = New ArrayList
                ' Actualizamos la tabla
                dbCmdUpdate = Consultas.dbCmdUpdateExpedientes(iIdExpediente, sCodigoExpedienteEstudio, iIdClaseEncargo, iIdTrabajo, iIdEstatus, dtFechaEntrada, _
                                 dtFechaCierre, sTitulo, sObservaciones, iIdTipoEncargante, iIdEntidadAlmacen, sCodigoAntecedente, oAuditValues)

                oArrayListaDeComandos.Add(dbCmdUpdate)


                ' Actualizamos la relación del expediente con la tarifa asociada
                dbCmdRelacionTarifas = Consultas.dbCmdUpdateExpedienteTarifas(iIdExpediente, iIdTarifa, oAuditValues)
                oArrayListaDeComandos.Add(dbCmdRelacionTarifas)

                ' Actualizamos la relación del expediente con la tipología asociada
                dbCmdRelacionTipologias = Consultas.dbCmdUpdateExpedienteTipologias(iIdExpediente, iIdTipologia, 1, oAuditValues)

                oArrayListaDeComandos.Add(dbCmdRelacionTipologias)

                ' Actualizamos sus atributos
                For Each oRowAtributos In dTableAtributos.Rows
                    ' Every row needs both an original and a current version. A row still in the
                    ' Added state has no original and a Deleted row has no current, so either one
                    ' throws here. Rows whose value did not change produce no command, and after
                    ' AcceptChanges on the caller's side nothing is detected.
                    If oRowAtributos("valor", DataRowVersion.Original) <> oRowAtributos("valor", DataRowVersion.Current) Then
                        oArrayListaDeComandos.Add(Consultas.dbCmdUpdateAtributosExpediente(iIdExpediente, oRowAtributos("id_atributo"), oRowAtributos("valor"), oAuditValues))
                    End If

                Next

                ' The list always holds at least the header, fee and type updates. With 2 changed
                ' attributes it holds 5 commands, so the upper bound is 4.
                ReDim dbCmdAtributos((oArrayListaDeComandos.Count - 1))
                oArrayListaDeComandos.CopyTo(dbCmdAtributos)
                ' All commands go in one transaction, so the header, the links and the changed
                ' attributes are updated together.
                Database.DBCentral.ExecuteTransaction(dbCmdAtributos)
            End If

        Catch ex As LogSavedException

            Throw ex

        Catch exExcept As Exception

            LogServer.SaveErrorInLogFile(exExcept)

            Throw New LogSavedException

        Finally

        End Try

    End Sub
#End Region

End Class
