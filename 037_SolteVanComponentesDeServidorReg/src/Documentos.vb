' Part of Documento that answers questions about one document of an expediente in the "DBCentral"
' database: whether it must be paid in cash or can be charged deferred, whether it can be
' withdrawn or deleted, its title, authorisations and documentation folders, and removing all of
' its rows before reinsertion. Overloads taking a workflow object id first look up the expediente
' and document ids, then delegate to the overloads that take those ids. The cash-payment checks
' feed bDocumentoComprobarCobroAplazado, and that result in turn feeds ComprobarRetiradaDocumento.
' The flag Constantes.TORNERA changes the deletion rules. Every method passes LogSavedException
' through unchanged and logs any other exception before replacing it with a new LogSavedException,
' so the error is logged exactly once. Option Strict Off allows the implicit conversions used
' throughout, such as DataRow values to Integer and AppSettings strings to Date.
Option Strict Off

Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Documentacion
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Navision

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region " Métodos Generador Dynamics "

#Region " Métodos Particulares "

    ''' <summary>
    ''' Resolves the workflow object to its expediente and document and delegates the cash-payment
    ''' check. The Boolean result of that check is returned through an Integer return type by
    ''' implicit conversion.
    ''' </summary>
    Public Function bHayEntidadesConPagoContadoObligatorioEnDocumento(ByVal iIdObjetoWorkflow As Integer) As Integer

        Dim iComando As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer

        Try

            Dim dsDatos As New DataSet()
            ' If the workflow id matches no row, both ids stay 0 and the delegated check runs with
            ' expediente 0 and document 0 rather than failing.
            iComando = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(iComando, dsDatos, "InfoFromWorkflow")

            If dsDatos.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatos.Tables(0).Rows(0)("id_expediente")
                iIdDocumento = dsDatos.Tables(0).Rows(0)("id_documento")
            End If

            Return bHayEntidadesConPagoContadoObligatorioEnDocumento(iIdExpediente, iIdDocumento)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns True when at least one colegiado or professional on the document has an entity that
    ''' Navision marks as requiring cash payment. Both lists are loaded into one DataSet and every
    ''' row is checked, with no early exit.
    ''' </summary>
    Public Function bHayEntidadesConPagoContadoObligatorioEnDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean

        Dim i As Integer
        Dim dsProELColDoc As New DataSet
        Dim sCifEntidad As String
        Dim oEntidad As Entidad = New Entidad()
        Dim oNavision As Navision = New Navision()

        Try

            Dim lComando As IDbCommand
            Dim bHayEntidadPagoAlContadoObligatorio As Boolean
            ' The table is copied because a DataTable can belong to only one DataSet. It is
            ' renamed so that the professionals table can be added next to it without a name
            ' clash. The colegiados query runs with no transaction, whereas the professionals
            ' query below joins dbtrans.
            dsProELColDoc.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento).Tables(0).Copy())
            dsProELColDoc.Tables("Colegiados").TableName = "DocumentoColegiados"

            lComando = Consultas.dbCmdSelectProfesionalesDocumento(iIdExpediente, iIdDocumento)
            lComando.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(lComando, dsProELColDoc, "DocumentoProfesionales")
            ' Vemos en colegiados del documento si hay alguno que pertenezca a algún contratante con pago obligatorio al contado
            For i = 0 To dsProELColDoc.Tables("DocumentoColegiados").Rows.Count - 1
                ' The entity's NIF is the key that Navision uses for the cash-payment lookup. Each
                ' row costs one NIF lookup plus one Navision call.
                sCifEntidad = oEntidad.GetNifDeEntidad(dsProELColDoc.Tables("DocumentoColegiados").Rows(i)("id_entidad"))
                If oNavision.bCompruebaEntidadConPagoContado(sCifEntidad) = True Then
                    bHayEntidadPagoAlContadoObligatorio = True
                End If
            Next

            ' Vemos en los profesionales del documento si hay alguno que pertenezca a algún contratante con pago obligatorio al contado
            For i = 0 To dsProELColDoc.Tables("DocumentoProfesionales").Rows.Count - 1
                ' For professionals, the id_profesional column is what gets passed to
                ' GetNifDeEntidad.
                sCifEntidad = oEntidad.GetNifDeEntidad(dsProELColDoc.Tables("DocumentoProfesionales").Rows(i)("id_profesional"))
                If oNavision.bCompruebaEntidadConPagoContado(sCifEntidad) = True Then
                    bHayEntidadPagoAlContadoObligatorio = True
                End If
            Next

            ' Stays False when both tables are empty.
            Return bHayEntidadPagoAlContadoObligatorio

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oEntidad = Nothing
            oNavision = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Workflow-id overload: resolves the expediente and document, then delegates to the id-based
    ''' HayProfesionalesEnDocumento. An unknown workflow id falls through with both ids at 0.
    ''' </summary>
    Public Function HayProfesionalesEnDocumento(ByVal iIdObjetoWorkflow As Integer) As Boolean

        Dim iComando As IDbCommand
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim dsDatos As DataSet

        Try

            dsDatos = New DataSet()
            iComando = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(iComando, dsDatos, "InfoFromWorkflow")

            If dsDatos.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = dsDatos.Tables(0).Rows(0)("id_expediente")
                iIdDocumento = dsDatos.Tables(0).Rows(0)("id_documento")
            End If

            Return HayProfesionalesEnDocumento(iIdExpediente, iIdDocumento)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            dsDatos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads the document row and returns its titulo column. If no row exists, Rows(0) throws, and
    ''' the error is logged and surfaced as LogSavedException.
    ''' </summary>
    Public Function DameTituloDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String

        Dim iComando As IDbCommand
        Dim dsDatos As DataSet

        Try

            dsDatos = New DataSet()

            iComando = Consultas.dbCmdSelectDocumentos(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(iComando, dsDatos, "Documentos")


            Return dsDatos.Tables(0).Rows(0)("titulo")


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns the whole DataSet with the document row for a workflow object, in a table named
    ''' "Documentos". The query joins the caller's transaction, so it sees that transaction's
    ''' uncommitted changes.
    ''' </summary>
    Public Function DameTituloComplementarioDeDocumento(ByVal iIdObjetoWorkflow As Integer, ByVal dbTrans As IDbTransaction) As DataSet

        Dim iComando As IDbCommand
        Dim dsDatos As DataSet

        Try

            dsDatos = New DataSet()

            iComando = Consultas.dbCmdSelectDocumentoDeObjetoWorkflow(iIdObjetoWorkflow)
            iComando.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(iComando, dsDatos, "Documentos")


            Return dsDatos

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Any error from the count query is logged and raised as LogSavedException.
    ''' </summary>
    Public Function bComprobarSiExisteDocumentoIgualTituloEnvioAbiertoEnTorneRa(ByVal iIdExpediente As Integer, ByVal iIdTipoDocumentoTitulo As Integer) As Boolean

        Dim iComando As IDbCommand
        Dim bHayDocumentoIgual As Boolean

        Try
            ' The command counts documents in the expediente that have an open shipment and the
            ' given title type. Any count above zero means a matching document exists.
            iComando = Consultas.dbCmdSelectDocumentosEnvioAbiertoIgualTituloEnExpediente(iIdExpediente, iIdTipoDocumentoTitulo)

            Try
                If Database.Item("DBCentral").GetScalarFromQuery(iComando) > 0 Then
                    bHayDocumentoIgual = True
                End If
            Catch ex As Exception
                ' Rethrows unchanged, so the outer handlers still log the error and wrap it.
                Throw
            End Try


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return bHayDocumentoIgual

    End Function

    ''' <summary>
    ''' Checks the expediente for documents with the given title types. If none are found, it
    ''' repeats the same count in the antecedent expediente, one level back only.
    ''' </summary>
    Public Function bComprobarSiExisteDocumentosConIdTitulos(ByVal iIdExpediente As Integer, ByVal siIdTipoDocumentoTitulos As String) As Boolean

        Dim iComando As IDbCommand
        Dim bHayDocumentosTitulos As Boolean
        Dim oExpediente As Expediente
        Dim aIdsExp(1) As Integer

        Try
            oExpediente = New Expediente
            iComando = Consultas.dbCmdSelectDocumentosConIdTitulosEnExpediente(iIdExpediente, siIdTipoDocumentoTitulos)
            If Database.Item("DBCentral").GetScalarFromQuery(iComando) > 0 Then
                bHayDocumentosTitulos = True
            Else
                ' Se buscan documentos de ampliación en expedientes anteriores
                aIdsExp = oExpediente.GetIdsExpedienteCodigoYAntecedente(oExpediente.DameExpedienteCodigo(iIdExpediente))
                Dim iIdExpAntec As Integer = aIdsExp(1)
                ' An antecedent id of 0 or less means there is no earlier expediente to search, so
                ' the result stays False.
                If iIdExpAntec > 0 Then
                    iComando = Consultas.dbCmdSelectDocumentosConIdTitulosEnExpediente(iIdExpAntec, siIdTipoDocumentoTitulos)
                    If Database.Item("DBCentral").GetScalarFromQuery(iComando) > 0 Then
                        bHayDocumentosTitulos = True
                    End If
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oExpediente = Nothing
        End Try

        Return bHayDocumentosTitulos

    End Function

    ''' <summary>
    ''' Returns True as soon as one encargante of the document passes
    ''' bComprobarEncarganteDeObraOficial. The check is skipped, returning False, when the
    ''' expediente itself is already obra oficial.
    ''' </summary>
    Private Function bCompruebaEncargantesObraOficialEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean

        Dim oEntidad As Entidad = New Entidad()
        Dim i As Integer
        Dim dsDatos As New DataSet
        Dim bHayEncargantesDeObraOficial As Boolean

        Dim oExpediente As Expediente = New Expediente()
        Try
            If oExpediente.bEsExpedienteObraOficial(iIdExpediente) = False Then
                ' The Encargantes table is copied so that it can be added to this local DataSet.
                dsDatos.Tables.Add(DameEncargantesDeDocumento(iIdExpediente, iIdDocumento, True).Tables("Encargantes").Copy())
                For i = 0 To dsDatos.Tables("Encargantes").Rows.Count - 1
                    If oEntidad.bComprobarEncarganteDeObraOficial(dsDatos.Tables("Encargantes").Rows(i)("id_encargante")) = True Then
                        bHayEncargantesDeObraOficial = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oEntidad = Nothing
            dsDatos = Nothing
            oExpediente = Nothing
        End Try

        Return bHayEncargantesDeObraOficial

    End Function


    ''' <summary>
    ''' Obtiene si la fecha de entrada es mayor que la de inicio de firmas
    ''' </summary>
    ''' <param name="dtFechaEntrada">Fecha Valor de Entrada</param>
    ''' <returns>True(Uso de sello de firma nuevo) ; Sino False(uso de sello de firma antiguo)</returns>
    Public Function bUsarSelloNuevo(ByVal dtFechaEntrada As Date, ByVal dtFechaVisado As Date) As Boolean

        Dim dtFechaInicioFirmaNueva As Date
        Dim iNumeroMesesProrrogaFirmaNueva As Integer

        Try
            Try
                ' Under Option Strict Off, the AppSettings string is converted to Date using the
                ' current culture. The fallback below applies only when reading or converting the
                ' value throws.
                dtFechaInicioFirmaNueva = ConfigurationSettings.AppSettings.Item("FechaInicioFirmaNueva")
            Catch ex As Exception
                'Si no existe la entrada del web.config se pone la fecha de 2011
                dtFechaInicioFirmaNueva = "15/09/2011"
            End Try

            Try
                ' Same pattern as above: the string setting is converted implicitly to Integer,
                ' with a fixed default when that throws.
                iNumeroMesesProrrogaFirmaNueva = ConfigurationSettings.AppSettings.Item("NumeroMesesProrrogaFirmaNueva")
            Catch ex As Exception
                'Si no existe la entrada del web.config se pone el valor 2
                iNumeroMesesProrrogaFirmaNueva = 2
            End Try


            'Condición 1: la fecha de visado está dentro de los meses de prórroga desde el inicio de la nueva firma
            If dtFechaVisado < dtFechaInicioFirmaNueva.AddMonths(iNumeroMesesProrrogaFirmaNueva) Then
                'Condición 2: la fecha de entrada no es anterior a la fecha de inicio de la firma nueva
                If dtFechaEntrada >= dtFechaInicioFirmaNueva Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' Once the extension window has passed, the new stamp is used regardless of the
                ' entry date.
                Return True
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Collects the colegiados for the given documents and returns two tables: that list, and
    ''' Navision's domiciliation request data for those colegiados. An empty input table gives an
    ''' empty DataSet.
    ''' </summary>
    Public Function DameInfoEconomicaColegiadosDeDocumentos(ByVal dtDocumentos As DataTable) As DataSet

        Dim oDsInfoEconomica As DataSet
        Dim oDtDocumentosDeColegiado As DataTable
        Dim i As Integer
        Dim sIdDocumentos As String

        Dim oNavision As Navision

        Try
            oDsInfoEconomica = New DataSet

            If dtDocumentos.Rows.Count > 0 Then

                ' The -1 argument is passed straight to DameDocumentosDelColegiado. The result is
                ' copied so the table can join the returned DataSet.
                oDtDocumentosDeColegiado = DameDocumentosDelColegiado(dtDocumentos, -1).Tables(0).Copy
                oDsInfoEconomica.Tables.Add(oDtDocumentosDeColegiado)

                ' Builds a comma-separated id list: rows with Id_Colegiado 12 and 40 produce "12,
                ' 40".
                For i = 0 To oDtDocumentosDeColegiado.Rows.Count - 1
                    If i = 0 Then
                        sIdDocumentos = oDtDocumentosDeColegiado.Rows(i)("Id_Colegiado")
                    Else
                        sIdDocumentos = sIdDocumentos & (", " & oDtDocumentosDeColegiado.Rows(i)("Id_Colegiado"))
                    End If
                Next

                ' With no rows the string is Nothing, which VB treats as equal to "". It is
                ' replaced by "-1" so that Navision receives a non-empty list.
                If sIdDocumentos = "" Then
                    sIdDocumentos = "-1"
                End If

                oNavision = New Navision()
                ' The Navision table is copied for the same single-owner reason as the colegiados
                ' table.
                oDsInfoEconomica.Tables.Add(oNavision.dTableSolicitaDomiciliacion(sIdDocumentos).Copy)
            End If

            Return oDsInfoEconomica

        Catch ex As Generic.ServiceComponents.BusinessException
            ' A BusinessException is logged but rethrown as itself, so callers keep its type and
            ' message instead of getting a LogSavedException.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' Clearing the local variable here does not affect the caller, because the reference
            ' has already been evaluated for the Return.
            oDsInfoEconomica = Nothing
            oNavision = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists the files in a document's documentation folder. The relative suffix
    ''' expediente\document\category directory\clasificador is built once, then combined with two
    ''' configured roots: the source folder and the destination store. Both paths and the suffix go
    ''' to GetDocumentacionFicheros.
    ''' </summary>
    Public Function DameDocumentoDocumentacion(ByVal sCodExpediente As String, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCategoria As ComponentesDeServidor.Constantes.TiposCategoriasArchivos, ByVal sClasificador As String) As DataSet

        Dim oEntidad As Entidad
        Dim sNombreDirectorioDocumentale As String
        Dim sSufijo As String
        Dim sPathOriginalServer As String
        Dim sPathDestinoClientServer As String
        Dim oDatatableListadoArchivos As DataTable
        Dim oDsListadoArchivos As New DataSet

        Try
            oEntidad = New Entidad

            ' Each category maps to its own AppSettings key for a subdirectory name. Any other
            ' category, including Ninguno, uses "", which Path.Combine skips.
            Select Case iIdTipoArchivoCategoria
                Case ComponentesDeServidor.Constantes.TiposCategoriasArchivos.CFO
                    sNombreDirectorioDocumentale = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionCFO")
                Case ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Renuncias
                    sNombreDirectorioDocumentale = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionRenuncias")
                Case ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Recepcion
                    sNombreDirectorioDocumentale = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionAcusesRecibo")
                Case ComponentesDeServidor.Constantes.TiposCategoriasArchivos.LibroIncidencias
                    sNombreDirectorioDocumentale = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionLibroIncidencias")
                Case Else
                    sNombreDirectorioDocumentale = ""
            End Select

            sSufijo = ""
            sPathOriginalServer = ConfigurationSettings.AppSettings.Get("DocumentacionDocumentos")

            If iIdDocumento <> -1 Then

                ' Example: code "E1", document 7, CFO directory "D", clasificador "C" gives
                ' "E1\7\D\C". With category Ninguno and clasificador "", the result is "E1\7".
                sSufijo = IO.Path.Combine(sCodExpediente + "\" + iIdDocumento.ToString(), IO.Path.Combine(sNombreDirectorioDocumentale, sClasificador))
            Else
                ' A document id of -1 means the folder sits directly under the expediente:
                ' "E1\D\C" in the example above.
                sSufijo = IO.Path.Combine(sCodExpediente, IO.Path.Combine(sNombreDirectorioDocumentale, sClasificador))
            End If

            ' Path.Combine discards the configured root if the suffix is rooted, so sCodExpediente
            ' and sClasificador are expected to be relative.
            sPathOriginalServer = IO.Path.Combine(sPathOriginalServer, sSufijo)

            sPathDestinoClientServer = ConfigurationSettings.AppSettings.Get("DocumentacionAlmacenDocumentos")
            sPathDestinoClientServer = IO.Path.Combine(sPathDestinoClientServer, sSufijo)

            oDatatableListadoArchivos = oEntidad.GetDocumentacionFicheros(sPathOriginalServer, sPathDestinoClientServer, sSufijo)

            oDsListadoArchivos.Tables.Add(oDatatableListadoArchivos)

            Return oDsListadoArchivos

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oEntidad = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Obtiene las carpetas con las extensiones de un con los datos
    ''' correspondientes a su expediente y documento.
    ''' </summary>
    Public Function DameDocumentoDocumentacion(ByVal sCodExpediente As String, ByVal iIdDocumento As Integer) As DataSet

        Try
            ' Calls the full overload with category Ninguno and an empty clasificador, so the
            ' listing is of the document's base folder.
            Return DameDocumentoDocumentacion(sCodExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.Ninguno, "")
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the document's authorisations in a table named "Autorizaciones". The query runs
    ''' outside any transaction.
    ''' </summary>
    Public Function GetAutorizacionesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet

        Try
            Dim lCmd As IDbCommand
            Dim dsAutorizaciones As New DataSet

            lCmd = Consultas.dbCmdSelectAutorizacionesDocumento(iIdExpediente, iIdDocumento)

            Database.Item("DBCentral").GetDataSetFromQuery(lCmd, dsAutorizaciones, "Autorizaciones")

            Return dsAutorizaciones

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' A document is charged deferred only when it has no habilitados, no professionals and no
    ''' entity requiring cash payment. OrElse stops at the first check that returns True, so the
    ''' later queries are skipped. All three checks use the caller's transaction.
    ''' </summary>
    Public Function bDocumentoComprobarCobroAplazado(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean

        Try

            Dim bDocumentoDeCobroAplazado As Boolean = True

            If HayHabilitadosEnDocumento(dbtrans, iIdExpediente, iIdDocumento) OrElse _
               HayProfesionalesEnDocumento(dbtrans, iIdExpediente, iIdDocumento) OrElse _
               bHayEntidadesConPagoContadoObligatorioEnDocumento(dbtrans, iIdExpediente, iIdDocumento) Then
                bDocumentoDeCobroAplazado = False
            End If

            Return bDocumentoDeCobroAplazado

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Workflow-id variant of the deferred-charge check. Because it uses Or rather than OrElse, all
    ''' three checks always run, and each one resolves the workflow object again on its own.
    ''' </summary>
    Public Function bDocumentoComprobarCobroAplazado(ByVal iIdObjetoUnicoWorflow As Integer) As Boolean

        Try

            Dim bDocumentoDeCobroAplazado As Boolean = True

            If (HayHabilitadosEnDocumento(iIdObjetoUnicoWorflow) Or _
                HayProfesionalesEnDocumento(iIdObjetoUnicoWorflow)) Or _
                bHayEntidadesConPagoContadoObligatorioEnDocumento(iIdObjetoUnicoWorflow) Then
                bDocumentoDeCobroAplazado = False
            End If

            Return bDocumentoDeCobroAplazado

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Comprueba si la documentación de un documento una
    ''' vez tramitado se puede retirar. Una vez comprobado que está en estado
    ''' Tramitado, se comprueba que los conceptos económicos en el caso
    ''' de estar gestionando de manera no aplazada estén cobrados en su totalidad,
    ''' así como en los documentos que se gestionan con pago aplazado que solicitadnos
    ''' la domiciliación.
    ''' </summary>
    Public Function ComprobarRetiradaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean

        Dim oConceptosEconomicos As ConceptosEconomicos = Nothing
        Dim bDocPuedeSerRetirado As Boolean = True

        Try

            ' Defaults to True, so a document not yet in the Tramitado state, or one without
            ' generated concepts, can always be withdrawn.
            oConceptosEconomicos = New ConceptosEconomicos
            If ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.Tramitado) Then

                'Compruebo si el documento es aplazado: en ese caso solo se exige lo de los colegiados
                Dim bAplazado As Boolean = bDocumentoComprobarCobroAplazado(Nothing, iIdExpediente, iIdDocumento)

                'Si hay conceptos económicos generados.
                If oConceptosEconomicos.bHayConceptosGeneradosEnDocumento(iIdExpediente, iIdDocumento) Then

                    'Comprobar si se ha cobrado todos los conceptos económicos
                    If Not oConceptosEconomicos.bCantidadesEconomicasSatisfechasDocumento(iIdExpediente, iIdDocumento, bAplazado) Then
                        bDocPuedeSerRetirado = False
                    End If

                End If

            End If

            Return bDocPuedeSerRetirado

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If oConceptosEconomicos IsNot Nothing Then oConceptosEconomicos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes every row that belongs to the document, with child tables first and Documentos last,
    ''' all within dbTrans so that the caller can roll back. Returns 1 when done.
    ''' </summary>
    Public Function BorrarDocumentoParaInsertar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dbTrans As IDbTransaction) As Integer

        Dim oConceptosEconomicos As ConceptosEconomicos

        Try

            ' The function's own return variable starts at 0 on entry, so this block runs on every
            ' call and then sets the result to 1.
            If BorrarDocumentoParaInsertar = 0 Then

                ' The deletion order follows the references between tables. Honorarios relations
                ' go before the fases, and colegiado functions and companies go before
                ' Documentos_Colegiados. Reordering these steps can make a delete fail on rows
                ' that still reference the target.
                EjecutaDelete(iIdExpediente, iIdDocumento, "Incidencias_Documentos", dbTrans)

                EjecutaDelete(iIdExpediente, iIdDocumento, "Honorarios_Edificacion", dbTrans)
                EjecutaDelete(iIdExpediente, iIdDocumento, "Honorarios_OtrosTrabajos", dbTrans)

                'TRAS BORRAR LAS RELACIONES EN EL PUNTO ANTERIOR, PUEDO YA BORRAR LAS FASES Y LAS ACTUACIONES 
                'ENTONCES BORRO LAS FASES
                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Fases_Edificacion", dbTrans)
                EjecutaDelete(iIdExpediente, iIdDocumento, "Honorarios", dbTrans)

                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Colegiados_Funciones", dbTrans)
                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Colegiados_Sociedades", dbTrans)
                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Colegiados", dbTrans)

                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Atributos", dbTrans)

                EjecutaDelete(iIdExpediente, iIdDocumento, "Baremacion", dbTrans)
                ' The documentary structure is cleared by a separate routine, placed between the
                ' Baremacion deletes and the remaining child tables.
                BorrarEstructuraDocumentalParaInsertar(iIdExpediente, iIdDocumento, dbTrans)

                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Superficies_Baremar", dbTrans)

                EjecutaDelete(iIdExpediente, iIdDocumento, "Conceptos_Economicos_Visado", dbTrans)

                EjecutaDelete(iIdExpediente, iIdDocumento, "Baremacion_Parametros", dbTrans)
                EjecutaDelete(iIdExpediente, iIdDocumento, "Baremacion_OtrosTrabajos", dbTrans)
                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_Encargantes", dbTrans)
                ' A failure deleting the technical data stops the removal before the states and
                ' workflow.
                Try
                    EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos_DatosTecnicos", dbTrans)
                Catch ex As Exception
                    Throw
                End Try
                ' Errors from clearing states or workflow processes stop the removal too; in Estudio
                ' mode the workflow processes are left in place.
                Try
                    BorrarEstadosDocumento(iIdExpediente, iIdDocumento, dbTrans)
                    ' When TORNERA is set, the workflow process rows are kept.
                    If Not ComponentesDeServidor.Constantes.TORNERA Then
                        BorrarWorkFlowProcesos(iIdExpediente, iIdDocumento, dbTrans)
                    End If
                Catch ex As Exception
                    Throw
                End Try
                'Borro el documento de la cola de avisos pendientes. 
                DeleteDocumentoAvisosPendientes(iIdExpediente, iIdDocumento, dbTrans)

                EjecutaDelete(iIdExpediente, iIdDocumento, "Documentos", dbTrans) 'IMPORTANTE QUE EL BORRADO DE DOCUMENTOS SEA EL ÚLTIMO SIEMPRE.
                BorrarDocumentoParaInsertar = 1

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oConceptosEconomicos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when the document can be fully deleted, or a negative code naming the first
    ''' obstacle found. -1: parent of a related document. -9: created from an encomienda. -2:
    ''' generated economic concepts. -3: notices already sent. -6: technically approved. -4: has a
    ''' workflow object in Tornera mode. -5: has title type 95. The checks run in that order.
    ''' </summary>
    Public Function CompruebaSiPodemosBorrarDocumento(ByVal iIdExpediente As Integer, ByVal iidDocumento As Integer) As Integer
        'Esta función comprueba si se puede borrar un documento de un expediente o lo que es lo mismo, la baja total del documento.

        Dim oConceptosEconomicos As ConceptosEconomicos
        Dim dsDatos As DataSet
        Dim iComando As IDbCommand

        Try

            oConceptosEconomicos = New ConceptosEconomicos

            ' PREGUNTAMOS SI EL DOCUMENTO ES PADRE DE ALGÚN OTRO DOCUMENTO ASOCIADO
            If bEsPadreDeAlgunDocumentoRelacionado(iIdExpediente, iidDocumento) Then
                Return -1
            End If

            If bComprobarHayDocumentosCreadosAPartirEncomenda(iIdExpediente, iidDocumento) Then
                Return -9 'No se puede borrar un documento creado a partir de una encomienda.
            End If

            ' The concepts, notices and technical-approval checks apply only when TORNERA is off.
            If Not ComponentesDeServidor.Constantes.TORNERA Then  'En Estudio se permite borrar siempre
                'Si en el documento hay conceptos generados, no lo podemos borrar
                If oConceptosEconomicos.bHayConceptosGeneradosEnDocumento(iIdExpediente, iidDocumento) Then
                    Return -2
                End If

                'Si alguno de los avisos asociados al documento ya ha sido enviado a través del proceso 
                'automático, no permitiryamos la eliminación del documento.
                If bHayAvisosEnviadosEnDocumento(iIdExpediente, iidDocumento) Then
                    Return -3
                End If

                'Si el documento ha sido aprobado técnicamente no lo podemos borrar
                If ComprobarEstados(iIdExpediente, iidDocumento, Constantes.EstadosDocumento.AprobadoTecnico) Then
                    Return -6
                End If

                If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                End If
            End If

            'Si el documento ha sido creado a partir de un título
            'no lo podemos borrar
            dsDatos = New DataSet()
            ' The document row is read last, for the two checks that depend on mode. If the row is
            ' missing, both checks are skipped and the function returns 0.
            iComando = Consultas.dbCmdSelectDocumentos(iIdExpediente, iidDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(iComando, dsDatos, "Documento")

            If dsDatos.Tables(0).Rows.Count > 0 Then

                If ComponentesDeServidor.Constantes.TORNERA Then
                    ' In Tornera mode, any workflow object id above 0 blocks the deletion.
                    If dsDatos.Tables(0).Rows(0)("id_objeto_unico_workflow") > 0 Then
                        Return -4
                    End If
                Else
                    ' The title column may be DBNull, so it is tested before the comparison. Under
                    ' Option Strict Off, comparing DBNull with 95 would throw.
                    If Not dsDatos.Tables(0).Rows(0)("id_tipo_documento_titulo") Is DBNull.Value Then
                        If dsDatos.Tables(0).Rows(0)("id_tipo_documento_titulo") = 95 Then
                            Return -5
                        End If
                    End If
                End If

            End If

            'llegamos a este punto porque no hay impedimentos para el borrado

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oConceptosEconomicos = Nothing
            dsDatos = Nothing
        End Try

    End Function

#End Region

#End Region

End Class
