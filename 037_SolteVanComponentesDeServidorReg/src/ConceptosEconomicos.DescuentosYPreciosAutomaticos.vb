' Computes automatic discounts, fixed prices and fee minutes for one document of an expediente. It
' reads its inputs from the first rows of tables in m_dSetConceptosEconomicosGeneracionInfo: entry
' date, delegations, title document type, format treatment, a payment-mode flag, and fee and price
' amounts. GeneraDescuentosAutomaticos and GeneraPreciosAutomaticos pick which Genera routine to
' run from the document type and calculation mode. GeneraDescuentosDireccion reads back the rows
' those routines leave in the CONCEPTOS_ECONOMICOS_DOCUMENTO table of
' m_dSetConceptosEconomicosDocumento, so the order of calls decides what that table holds. Every
' method logs an unexpected exception once and rethrows it as LogSavedException.
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.Remoting
Imports System.Security.Cryptography
Imports System.Web
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Reports
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports Generic.WorkFlow
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor


Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

#Region "Descuentos Automaticos"

    ''' <summary>
    ''' Chooses and runs the discount routine for the current document. It branches first on whether
    ''' DatosTecnicos reports price-based calculation rather than bases, then on the title document
    ''' type. The price branch discounts the final price; the bases branch discounts the final fees
    ''' or a fixed document price.
    ''' </summary>
    Private Sub GeneraDescuentosAutomaticos()
        Dim bCobroCajaOCredito As Boolean
        Dim dHonorariosReales As Double
        Dim dHonorariosFinales As Double
        Dim dtFechaEntrada As Date
        Dim iIdDelegacionEconomicaExpediente As Integer
        Dim iIdDelegacionTramite As Integer
        Dim sKeyTiposDocumentos As String
        Dim iIdTipoDocumentoTitulo As Integer
        Dim iIdTratamientoFormato As TiposFormatos
        Dim dPrecioFinal As Double
        Dim dtFechaRelativa As Date
        Try
            ' Row 0 of the document info table is read without checking Rows.Count, so an empty
            ' table raises an exception that ends up logged and rethrown as LogSavedException;
            ' only the title document type is checked for DBNull.
            dtFechaEntrada = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(FECHA_ENTRADA))
            iIdDelegacionEconomicaExpediente = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_ECONOMICA))
            iIdDelegacionTramite = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_TRAMITE))
            ' When the title type is null, iIdTipoDocumentoTitulo keeps 0, which matches neither
            ' 95 nor 48 below.
            If Not m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_TIPO_DOCUMENTO_TITULO) Is DBNull.Value Then iIdTipoDocumentoTitulo = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_TIPO_DOCUMENTO_TITULO))
            iIdTratamientoFormato = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_TRATAMIENTO_FORMATO))

            ' The flag is true only when an expediente attribute row exists and its VALOR is "1";
            ' no row, a null or any other value gives false.
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_EXPEDIENTE_ATRIBUTOS).Rows.Count > 0 Then
                If Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_EXPEDIENTE_ATRIBUTOS).Rows(0).Item(VALOR)) AndAlso m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_EXPEDIENTE_ATRIBUTOS).Rows(0).Item(VALOR) = "1" Then
                    bCobroCajaOCredito = True
                Else
                    bCobroCajaOCredito = False
                End If
            Else
                bCobroCajaOCredito = False
            End If
            'modo cobro en caja/credito/gratis
            If Now.Year >= CInt(ConfigurationSettings.AppSettings.Get("AnoEntradaNuevoCodigoExpediente")) Then bCobroCajaOCredito = False

            ' Each amount is rounded to two decimals and becomes 0 when null, so a stored 1234.567
            ' becomes 1234.57; without a fee row all three stay 0.
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows.Count > 0 Then
                If Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(HONORARIOS_REALES)) Then
                    dHonorariosReales = Utilities.Round(CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(HONORARIOS_REALES)), 2)
                Else
                    dHonorariosReales = 0
                End If
                If Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(HONORARIOS_FINALES)) Then
                    dHonorariosFinales = Utilities.Round(CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(HONORARIOS_FINALES)), 2)
                Else
                    dHonorariosFinales = 0
                End If
                If Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(PRECIO_FINAL)) Then
                    dPrecioFinal = Utilities.Round(CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(PRECIO_FINAL)), 2)
                Else
                    dPrecioFinal = 0
                End If
            Else
                dHonorariosReales = 0
                dHonorariosFinales = 0
            End If

            ' AppSettings returns Nothing for a missing key, and any exception is swallowed, so
            ' processing continues with whatever value was obtained.
            Try
                sKeyTiposDocumentos = ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL)
            Catch ex As Exception
            End Try

            Dim oDocumento As New DatosTecnicos

            ' True selects the price-based path; false falls to the bases path that starts at the
            ' Else.
            If oDocumento.bDocumentoModoCalculoPrecioYNoBases(m_iIdExpediente, m_iIdDocumento, dtFechaEntrada) Then

                ' Both arms assign Now, so the relative date here is always the current time
                ' regardless of the entry year.
                If dtFechaEntrada.Year >= Now.Year - 1 Then
                    dtFechaRelativa = Now
                Else
                    dtFechaRelativa = Now
                End If
                ' Fixed discounts on the final price are always generated first in this path; the
                ' certificate or entity discounts below are added on top only when not TORNERA.
                GeneraDescuentosFijos(dPrecioFinal, bCobroCajaOCredito, iIdDelegacionTramite, dtFechaRelativa, iIdTratamientoFormato)
                If Not TORNERA Then
                    ' For a final-work certificate type the price becomes the CFO procedure row's
                    ' "precio" plus the configured SobrePrecioCFO, e.g. 100 plus 15 gives 115; if
                    ' the setting cannot be converted the error is swallowed and 100 is kept. With
                    ' no CFO row or a null precio no professional discounts are made.
                    If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTipoDocumentoTitulo) Then
                        If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows.Count > 0 AndAlso Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("precio")) Then
                            dPrecioFinal = CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("precio"))
                            Try
                                dPrecioFinal += CDbl(ConfigurationSettings.AppSettings.Get("SobrePrecioCFO"))
                            Catch ex As Exception

                            End Try
                            GeneraDescuentosFijosProfesionales(dPrecioFinal, bCobroCajaOCredito, iIdDelegacionTramite, dtFechaRelativa, iIdTratamientoFormato)
                        End If
                    ElseIf iIdTipoDocumentoTitulo = 95 Then
                        ' Type 95 discounts use the document's fixed price and go to the procedure
                        ' entity only when Id_Entidad_tramite is present and positive; 0 or a
                        ' negative id skips them.
                        If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows.Count > 0 AndAlso Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("Id_Entidad_tramite")) Then
                            dPrecioFinal = dCompruebaDocumentoPrecioFijoValor(m_iIdExpediente, m_iIdDocumento)
                            Dim lIdEntidadTramite As Integer = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("Id_Entidad_tramite"))
                            If lIdEntidadTramite > 0 Then
                                GeneraDescuentosFijosAEntidad(lIdEntidadTramite, dPrecioFinal, bCobroCajaOCredito, iIdDelegacionTramite, dtFechaRelativa, iIdTratamientoFormato)
                            End If
                        End If

                    End If
                End If

            Else
                ' VB converts the configured string to a number for this comparison, so a setting
                ' of 12 matches title type 12.
                If (sKeyTiposDocumentos = iIdTipoDocumentoTitulo) Then
                    If Not TORNERA Then
                        ' The scalar query runs only when not TORNERA, and a database or cast
                        ' error here still aborts the method into the catch.
                        dtFechaRelativa = CType(Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectDocumentoDatosTecnicosObraOficialFecha(m_iIdExpediente, m_iIdDocumento)), Date)
                    Else
                        dtFechaRelativa = Now
                    End If
                    ' Overwrites the date chosen in either arm above, so GeneraDescuentos always
                    ' receives the current time.
                    dtFechaRelativa = Now
                    GeneraDescuentos(dHonorariosFinales, bCobroCajaOCredito, iIdDelegacionTramite, dtFechaRelativa, iIdTratamientoFormato)
                ElseIf iIdTipoDocumentoTitulo = 48 Then
                    If dtFechaEntrada.Year >= Now.Year - 1 Then
                        dtFechaRelativa = Now
                    Else
                        dtFechaRelativa = Now
                    End If
                    ' Type 48 fee discounts go through GeneraDescuentosDireccion, using as the cap
                    ' the fixed value that dCompruebaTipoDocumentoPrecioFijoValor returns for type
                    ' 7 at the entry date.
                    GeneraDescuentosDireccion(dHonorariosFinales, bCobroCajaOCredito, iIdDelegacionTramite, dtFechaRelativa, iIdTratamientoFormato, dCompruebaTipoDocumentoPrecioFijoValor(7, dtFechaEntrada))
                ElseIf bCompruebaTipoDocumentoPrecioFijo(m_iIdExpediente, m_iIdDocumento) Then
                    If dtFechaEntrada.Year >= Now.Year - 1 Then
                        dtFechaRelativa = Now
                    Else
                        dtFechaRelativa = Now
                    End If
                    ' Documents with a fixed price are discounted on that price instead of on
                    ' fees; any other document falls to plain fee discounts in the last Else.
                    GeneraDescuentosFijos(dCompruebaDocumentoPrecioFijoValor(m_iIdExpediente, m_iIdDocumento), bCobroCajaOCredito, iIdDelegacionTramite, dtFechaRelativa, iIdTratamientoFormato)
                Else
                    If dtFechaEntrada.Year >= Now.Year - 1 Then
                        dtFechaRelativa = Now
                    Else
                        dtFechaRelativa = Now
                    End If
                    GeneraDescuentos(dHonorariosFinales, bCobroCajaOCredito, iIdDelegacionTramite, dtFechaRelativa, iIdTratamientoFormato)
                End If

            End If
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it passes straight up without a
            ' second log entry.
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged once here and replaced by LogSavedException, so
            ' callers only need to handle that one type.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Precios Automaticos"
    ''' <summary>
    ''' Generates the automatic fixed prices for the document, dated by the official procedure state
    ''' rather than by Now. It always starts with GeneraPreciosFijos and then adds certificate or
    ''' entity prices when not TORNERA. Unlike the discount path, the later price routines also
    ''' receive the expediente's economic delegation.
    ''' </summary>
    Private Sub GeneraPreciosAutomaticos()
        Dim bCobroCajaOCredito As Boolean
        Dim dtFechaEntrada As Date
        Dim iIdDelegacionEconomicaExpediente As Integer
        Dim iIdDelegacionTramite As Integer
        Dim sKeyTiposDocumentos As String
        Dim iIdTipoDocumentoTitulo As Integer
        Dim iIdTratamientoFormato As TiposFormatos
        Try
            dtFechaEntrada = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(FECHA_ENTRADA))
            iIdDelegacionEconomicaExpediente = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_ECONOMICA))
            iIdDelegacionTramite = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_TRAMITE))
            If Not m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_TIPO_DOCUMENTO_TITULO) Is DBNull.Value Then iIdTipoDocumentoTitulo = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_TIPO_DOCUMENTO_TITULO))
            iIdTratamientoFormato = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_TRATAMIENTO_FORMATO))
            Dim dFechaEstadoOficial As Date

            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_EXPEDIENTE_ATRIBUTOS).Rows.Count > 0 Then
                If Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_EXPEDIENTE_ATRIBUTOS).Rows(0).Item(VALOR)) AndAlso m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_EXPEDIENTE_ATRIBUTOS).Rows(0).Item(VALOR) = "1" Then
                    bCobroCajaOCredito = True
                Else
                    bCobroCajaOCredito = False
                End If
            Else
                bCobroCajaOCredito = False
            End If

            ' The first procedure-state row's fecha_inicial dates every price; with no state row
            ' the current time is used, and a null fecha_inicial makes CDate throw.
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dFechaEstadoOficial = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0).Item("fecha_inicial"))
            Else
                dFechaEstadoOficial = Now
            End If

            'modo cobro en caja/credito/gratis
            If Now.Year >= CInt(ConfigurationSettings.AppSettings.Get("AnoEntradaNuevoCodigoExpediente")) Then bCobroCajaOCredito = False

            Dim dPrecioFinal As Double
            ' Only the final price is needed here; it is rounded to two decimals and is 0 when
            ' null or when there is no fee row.
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows.Count > 0 Then
                If Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(PRECIO_FINAL)) Then
                    dPrecioFinal = Utilities.Round(CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(PRECIO_FINAL)), 2)
                Else
                    dPrecioFinal = 0
                End If
            Else
                dPrecioFinal = 0
            End If

            Try
                sKeyTiposDocumentos = ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL)
            Catch ex As Exception
            End Try

            Dim oDocumento As New DatosTecnicos
            ' Base fixed prices are always generated, even for a 0 amount, before the
            ' type-specific prices below.
            GeneraPreciosFijos(dPrecioFinal, bCobroCajaOCredito, iIdDelegacionTramite, dFechaEstadoOficial, iIdTratamientoFormato)
            If Not TORNERA Then
                ' Same certificate rule as in the discount path, precio plus SobrePrecioCFO, but
                ' the professional prices also get the economic delegation.
                If Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTipoDocumentoTitulo) Then
                    If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows.Count > 0 AndAlso Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("precio")) Then
                        dPrecioFinal = CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("precio"))
                        Try
                            dPrecioFinal += CDbl(ConfigurationSettings.AppSettings.Get("SobrePrecioCFO"))
                        Catch ex As Exception

                        End Try
                        GeneraPreciosFijosProfesionales(dPrecioFinal, bCobroCajaOCredito, iIdDelegacionTramite, iIdDelegacionEconomicaExpediente, dFechaEstadoOficial, iIdTratamientoFormato)
                    End If
                ElseIf iIdTipoDocumentoTitulo = 95 Then
                    ' Entity prices for type 95 are made only for a positive Id_Entidad_tramite
                    ' and use the document's fixed value as the amount.
                    If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows.Count > 0 AndAlso Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("Id_Entidad_tramite")) Then
                        dPrecioFinal = dCompruebaDocumentoPrecioFijoValor(m_iIdExpediente, m_iIdDocumento)
                        Dim lIdEntidadTramite As Integer = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_CFO_TRAMITE).Rows(0).Item("Id_Entidad_tramite"))
                        If lIdEntidadTramite > 0 Then
                            GeneraPreciosFijosAEntidad(lIdEntidadTramite, dPrecioFinal, bCobroCajaOCredito, iIdDelegacionTramite, iIdDelegacionEconomicaExpediente, dFechaEstadoOficial, iIdTratamientoFormato)
                        End If
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Minutas Automaticas"

    ''' <summary>
    ''' Passes the given fee amount and the colegiado and encargante tables to GeneraMinutas,
    ''' together with both delegations taken from row 0 of the document info.
    ''' </summary>
    Private Sub GeneraMinutasAutomaticasDocumento(ByVal dHonorariosReales As Double, ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable)
        Try
            Dim iIdDelegacionEconomica As Integer = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_ECONOMICA))
            Dim iIdDelegacionTramite As Integer = CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_TRAMITE))
            GeneraMinutas(dHonorariosReales, iIdDelegacionEconomica, iIdDelegacionTramite, dTableColegiados, dTableEncargantes)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Takes the real fees from the fee table, rounded to two decimals and 0 when null or absent.
    ''' It then passes them with the info dataset's colegiados and encargantes tables to the
    ''' overload above.
    ''' </summary>
    Private Sub GeneraMinutasAutomaticasDocumento()
        Try
            Dim dHonorariosReales As Double
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows.Count > 0 Then
                If Not IsDBNull(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(HONORARIOS_REALES)) Then
                    dHonorariosReales = Utilities.Round(CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_HONORARIOS).Rows(0).Item(HONORARIOS_REALES)), 2)
                Else
                    dHonorariosReales = 0
                End If
            Else
                dHonorariosReales = 0
            End If
            GeneraMinutasAutomaticasDocumento(dHonorariosReales, m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS), m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Descuentos Automaticos Plataforma"

    ''' <summary>
    ''' Applies three numbered discounts through AplicaDescuento, in a fixed order, all on the same
    ''' reference amount, delegation, date and format. besOO receives the caller's payment-mode
    ''' flag: false applies 1, 2 and 15, true applies 3, 4 and 16.
    ''' </summary>
    Private Sub GeneraDescuentos(ByVal dHonorariosReferencia As Double, ByVal besOO As Boolean, ByVal iIdDelegacionTramite As Integer, ByVal dtFecha As Date, ByVal iIdTratamientoFormato As Integer)
        Dim dsInfoDescuento As DataSet
        Try
            'descuento FIP
            If Not besOO Then
                AplicaDescuento(1, dHonorariosReferencia, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato)
                AplicaDescuento(2, dHonorariosReferencia, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato)
                AplicaDescuento(15, dHonorariosReferencia, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato)
            Else
                AplicaDescuento(3, dHonorariosReferencia, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato)
                AplicaDescuento(4, dHonorariosReferencia, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato)
                AplicaDescuento(16, dHonorariosReferencia, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsInfoDescuento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Generates fee discounts and compares their total with the fixed cap dCuotafijaCFO. Above the
    ''' cap, each discount concept is reduced by its fixed-discount counterpart computed on the cap.
    ''' At or below the cap, every concept is removed.
    ''' </summary>
    Private Sub GeneraDescuentosDireccion(ByVal dHonorariosReferencia As Double, ByVal besOO As Boolean, ByVal iIdDelegacionTramite As Integer, ByVal dtFecha As Date, ByVal iIdTratamientoFormato As Integer, ByVal dCuotafijaCFO As Double)
        Dim dImporteBaseConceptosDescuento As Double
        Dim i As Integer
        Dim aRowImportes() As DataRow
        Dim mRowNuevoDocumento As DataRow
        Try
            ' Fills the concepts table first; the total below and both copies later depend on the
            ' rows this call leaves there.
            GeneraDescuentos(dHonorariosReferencia, besOO, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato)
            dImporteBaseConceptosDescuento = 0
            ' Sums IMPORTE over every row in the table, whichever routine added it; the sum uses
            ' late binding, so a null IMPORTE would make the addition throw.
            For Each mRowNuevoDocumento In m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows
                dImporteBaseConceptosDescuento += mRowNuevoDocumento.Item(IMPORTE)
            Next
            'Comprobamos si hay descuentos a aplicar
            'Obtenemos los descuentos de aplicacion de BIM Cuota Fija
            'Se toma el primer descuento del año actual que tenga datos
            Dim dsNuevoDescuento As DataSet = dSetGetInfoDescuentoFromDb(1, Now.Year, iIdDelegacionTramite, iIdTratamientoFormato)
            If dsNuevoDescuento.Tables(0).Rows.Count <= 0 Then
                dsNuevoDescuento = dSetGetInfoDescuentoFromDb(3, Now.Year, iIdDelegacionTramite, iIdTratamientoFormato)
                If dsNuevoDescuento.Tables(0).Rows.Count <= 0 Then
                    dsNuevoDescuento = dSetGetInfoDescuentoFromDb(15, Now.Year, iIdDelegacionTramite, iIdTratamientoFormato)
                    If dsNuevoDescuento.Tables(0).Rows.Count <= 0 Then
                        dsNuevoDescuento = dSetGetInfoDescuentoFromDb(16, Now.Year, iIdDelegacionTramite, iIdTratamientoFormato)
                    End If
                End If
            End If
            'Si el precio de la suma de conceptos de descuento mas las preinscripcinoes es mayor que la Cuota Fija CFO
            If dImporteBaseConceptosDescuento > dCuotafijaCFO Then

                ' The copy keeps the fee-based discount rows apart while the live table is
                ' emptied, so GeneraDescuentosFijos writes into an empty table; IMPORTETOTAL is
                ' made writable because it is recomputed below.
                Dim dtConceptoDescuentosTemporal As DataTable = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Copy
                dtConceptoDescuentosTemporal.Columns(IMPORTETOTAL).ReadOnly = False
                m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows.Clear()
                m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).AcceptChanges()

                'Y luego aplicar el resto de descuentos
                GeneraDescuentosFijos(dCuotafijaCFO, besOO, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato)

                ' The second copy keeps only the fixed discounts computed on the cap, and the live
                ' table is emptied again so that only the adjusted rows appended at the end
                ' remain.
                Dim dtConceptoSinDescuentosTemporal As DataTable = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Copy
                m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Clear()
                m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).AcceptChanges()

                Dim idEntidadDestino As Integer
                Dim idIdentificador As Integer
                Dim idDelegacionEconomica As Integer
                For Each mRowNuevoDocumento In dtConceptoDescuentosTemporal.Rows
                    idEntidadDestino = mRowNuevoDocumento.Item(ID_ENTIDAD_DESTINO)
                    idIdentificador = mRowNuevoDocumento.Item(IDENTIFICADOR)
                    idDelegacionEconomica = mRowNuevoDocumento.Item(ID_DELEGACION_ECONOMICA)
                    ' Rows are matched by destination entity and identifier, and only the first
                    ' match is used; rows with no match, or any row when no discount info was
                    ' found, keep their original amounts.
                    aRowImportes = dtConceptoSinDescuentosTemporal.Select(" Id_Entidad_Destino=" & idEntidadDestino.ToString & " And Identificador=" & idIdentificador.ToString)
                    If (aRowImportes.GetLength(0) > 0 And dsNuevoDescuento.Tables(0).Rows.Count > 0) Then
                        ' For example, IMPORTE 200 with a counterpart of 50 and PORCENTAJEIVA 21
                        ' becomes IMPORTE 150, IVA 31.5 and IMPORTETOTAL 181.5.
                        mRowNuevoDocumento.Item(IMPORTE) -= aRowImportes(0).Item(IMPORTE) 'Quito al importe del concepto que se va a descontar los descuentos
                        mRowNuevoDocumento.Item(IVA) = Utilities.Round(CDbl(mRowNuevoDocumento.Item(IMPORTE) * dsNuevoDescuento.Tables(0).Rows(0).Item(PORCENTAJEIVA) / 100), 2)
                        mRowNuevoDocumento.Item(IMPORTETOTAL) = mRowNuevoDocumento.Item(IMPORTE) + mRowNuevoDocumento.Item(IVA)
                    End If
                Next
                'Insertamos a la primera tabla cuotasfijas con descuentos aplicados
                Utilities.AppendRowsToDataTable(m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO), dtConceptoDescuentosTemporal)
            Else
                ' At or below the cap, no discount concept remains for this document.
                m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows.Clear()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

End Class
