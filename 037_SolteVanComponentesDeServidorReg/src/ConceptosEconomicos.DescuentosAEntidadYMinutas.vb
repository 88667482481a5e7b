Imports Microsoft.VisualBasic

Imports System.Data
Imports System.Data.SqlClient

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.AccesoDatos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad


Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.WorkFlow

''' <summary> 
''' Clase "ConceptosEconomicos" 
''' </summary>
Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

#Region "Propiedades"
#End Region
#Region "Variables a nivel de clase"

#End Region

#Region "Constantes a nivel de clase"

#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' Método que comprueba todos los precios fijos de las distintas tablas de la base de datos y los
    ''' agrega a un DataSet del que se podrán posteriormente sacar los resúmenes.
    ''' </summary>
    Private Sub GeneraPreciosFijosProfesionales(ByVal dPreciofijo As Double, ByVal besOO As Boolean, _
                                                ByVal iIdDelegacionTramite As Integer, _
                                                ByVal iIdDelegacionEconomica As Integer, ByVal dtFechaConcepto As DateTime, _
                                                ByVal iIdTratamientoFormato As Integer)
        Dim dSetDatos As DataSet
        Try
            'Se necesita pudiera haber más de un profesional ya que a partir de cierta fecha hay dos técnicos en
            'los expedientes de extinción. Si encuentra en CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES más de una fila
            'significa que se ha dado el caso anterior.
            Dim iCuenta = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows.Count
            Dim i As Integer
            ' One AplicaPrecioAEntidad call is made for each row of the PROFESIONALES table, so an
            ' empty table records no price. Every call gets the same dPreciofijo together with
            ' that row's ID_PROFESIONAL, Porcentaje and Nombre, so each professional's own
            ' percentage travels with the full fixed price.
            For i = 0 To m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows.Count - 1
                ' When besOO is False the concept type is 15, otherwise it is 16.
                ' GeneraPreciosFijosAEntidad uses the same pairing, and it is also the third type
                ' in GeneraDescuentosFijosAEntidad.
                If besOO = False Then
                    AplicaPrecioAEntidad(TiposEntidadesParaNavision.Profesional, 15, dPreciofijo, iIdDelegacionTramite, iIdDelegacionEconomica, dtFechaConcepto, iIdTratamientoFormato, _
                                         m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i)(ID_PROFESIONAL), m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i).Item("Porcentaje"), m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i).Item("Nombre")) 'nombre calculado en la bbdd
                Else
                    AplicaPrecioAEntidad(TiposEntidadesParaNavision.Profesional, 16, dPreciofijo, iIdDelegacionTramite, iIdDelegacionEconomica, dtFechaConcepto, iIdTratamientoFormato, _
                                         m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i)(ID_PROFESIONAL), m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i).Item("Porcentaje"), m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i).Item("Nombre")) 'nombre calculado en la bbdd
                End If
            Next
        Catch ex As LogSavedException
            ' A LogSavedException has already been written to the log further down, so it is
            ' passed up as is and is not logged a second time.
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged here and replaced by LogSavedException, which tells
            ' callers that logging has already happened.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dSetDatos = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Grosses up the fixed fee dCuotafija by the sum of the percentages of three concept types,
    ''' read for the year the procedure started. The resulting amount is then applied as a discount
    ''' of each of those three types to the destination entity.
    ''' </summary>
    Private Sub GeneraDescuentosFijosAEntidad(ByVal iIdEntidadDestino As Integer, ByVal dCuotafija As Double, ByVal besOO As Boolean, _
                                              ByVal iIdDelegacionTramite As Integer, ByVal dtFecha As DateTime, ByVal iIdTratamientoFormato As Integer)
        Dim dSetDatos As DataSet
        Dim dtFechaInicio As DateTime
        Dim eTipoEntidad As Integer
        Dim uIdEntidad As Integer
        Dim dPorcentajeTORTAFEN As Double
        Dim dPorcentajeColProv As Double
        Dim dPorcentajeTotal As Double
        Dim oEntidad As New Entidad

        Try
            ' The start date is fecha_inicial from the first ESTADO_TRAMITE row. When that table
            ' is empty, Now is used instead, so the rate lookups below then use the current year.
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dtFechaInicio = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0)("fecha_inicial")
            Else 'no deberia haber nunca expediente en cargo sin estado tramite inicio, pero por si acaso:
                dtFechaInicio = Now
            End If
            ' The entity name is looked up once and reused by all three discount calls.
            Dim sEntidad As String = oEntidad.GetEntidadNombre(iIdEntidadDestino)
            Dim dImporteCalculado As Double = 0
            Dim iIdDelegacion As Integer = 0
            iIdDelegacion = iIdDelegacionTramite

            'COLEGIOS AGRUPADOS
            If besOO = False Then

                'TORTAFEN
                dSetDatos = dSetGetInfoDescuentoFromDb(1, dtFechaInicio.Year, iIdDelegacion, iIdTratamientoFormato)
                If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then
                    dPorcentajeTORTAFEN = dSetDatos.Tables(0).Rows(0)("Porcentaje")
                End If
                'Colegio
                dSetDatos = dSetGetInfoDescuentoFromDb(2, dtFechaInicio.Year, iIdDelegacion, iIdTratamientoFormato)
                If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then
                    dPorcentajeColProv = dSetDatos.Tables(0).Rows(0)("Porcentaje")
                End If
                'Ingreso 2007, nosotros también cobramos un porcentaje en los precios fijos
                dSetDatos = dSetGetInfoDescuentoFromDb(15, dtFechaInicio.Year, iIdDelegacion, iIdTratamientoFormato)
                If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then
                    dPorcentajeColProv += dSetDatos.Tables(0).Rows(0)("Porcentaje")
                End If
            Else
                'solo se da en los TORTAFEN que son como un colegio provincial individual
                'OO
                dSetDatos = dSetGetInfoDescuentoFromDb(3, dtFechaInicio.Year, iIdDelegacion, iIdTratamientoFormato)
                If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then
                    dPorcentajeTORTAFEN = dSetDatos.Tables(0).Rows(0)("Porcentaje")
                End If
                'OO2
                dSetDatos = dSetGetInfoDescuentoFromDb(4, dtFechaInicio.Year, iIdDelegacion, iIdTratamientoFormato)
                If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then
                    dPorcentajeColProv = dSetDatos.Tables(0).Rows(0)("Porcentaje")
                End If
                'Ingreso 2007, nosotros también cobramos un porcentaje en los precios fijos
                dSetDatos = dSetGetInfoDescuentoFromDb(16, dtFechaInicio.Year, iIdDelegacion, iIdTratamientoFormato)
                If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then
                    dPorcentajeColProv += dSetDatos.Tables(0).Rows(0)("Porcentaje")
                End If
            End If

            ' Because dPorcentajeOtros is 100, its factor is 1, and since dPorcentajeTotal starts
            ' at 0 the total equals (TORTAFEN + ColProv) / 100. For example, rates of 5 and 10
            ' give 0.15, and a cuota of 30 gives 30 / 0.15 = 200. If both rates are 0, this Double
            ' division returns Infinity (or NaN when the cuota is 0) rather than throwing.
            Dim dPorcentajeOtros As Double = 100
            dPorcentajeTotal += dPorcentajeOtros / 100 * ((dPorcentajeTORTAFEN + dPorcentajeColProv) / 100)
            dImporteCalculado = dCuotafija / dPorcentajeTotal
            iIdDelegacion = iIdDelegacionTramite

            ' The same grossed-up amount and a 100 percent share go to each of the three concept
            ' types. iIdDelegacion and iIdDelegacionTramite hold the same value at this point.
            If besOO = False Then
                AplicaDescuentoAEntidad(TiposEntidadesParaNavision.UnidadAdministrativa, 1, dImporteCalculado, iIdDelegacion, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato, iIdEntidadDestino, dPorcentajeOtros, sEntidad)
                AplicaDescuentoAEntidad(TiposEntidadesParaNavision.UnidadAdministrativa, 2, dImporteCalculado, iIdDelegacion, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato, iIdEntidadDestino, dPorcentajeOtros, sEntidad)
                AplicaDescuentoAEntidad(TiposEntidadesParaNavision.UnidadAdministrativa, 15, dImporteCalculado, iIdDelegacion, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato, iIdEntidadDestino, dPorcentajeOtros, sEntidad)
            Else
                ' The besOO branch mirrors the one above, using types 3, 4 and 16 in place of 1, 2
                ' and 15.
                AplicaDescuentoAEntidad(TiposEntidadesParaNavision.UnidadAdministrativa, 3, dImporteCalculado, iIdDelegacion, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato, iIdEntidadDestino, dPorcentajeOtros, sEntidad)
                AplicaDescuentoAEntidad(TiposEntidadesParaNavision.UnidadAdministrativa, 4, dImporteCalculado, iIdDelegacion, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato, iIdEntidadDestino, dPorcentajeOtros, sEntidad)
                AplicaDescuentoAEntidad(TiposEntidadesParaNavision.UnidadAdministrativa, 16, dImporteCalculado, iIdDelegacion, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato, iIdEntidadDestino, dPorcentajeOtros, sEntidad)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dSetDatos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Records the whole fixed price for a single destination entity under concept type 15, or
    ''' under 16 when besOO is True. The professional variant instead passes a per-row percentage.
    ''' </summary>
    Private Sub GeneraPreciosFijosAEntidad(ByVal iIdEntidadDestino As Integer, ByVal dPreciofijo As Double, ByVal besOO As Boolean, _
                                           ByVal iIdDelegacionTramite As Integer, ByVal iIdDelegacionEconomica As Integer, _
                                           ByVal dtFechaConcepto As DateTime, ByVal iIdTratamientoFormato As Integer)
        Dim dSetDatos As DataSet
        Dim sEntidad As String
        Dim oEntidad As New Entidad
        Try
            ' The incoming dtFechaConcepto is always overwritten. It becomes fecha_inicial from
            ' the first ESTADO_TRAMITE row, or Now when that table has no rows.
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dtFechaConcepto = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0)("fecha_inicial")
            Else 'no deberia haber nunca expediente en cargo sin estado tramite inicio, pero por si acaso:
                dtFechaConcepto = Now

            End If
            sEntidad = oEntidad.GetEntidadNombre(iIdEntidadDestino)
            ' A fixed 100 percent share means the single entity carries the entire price.
            Dim dPorcentajeOtros As Double = 100
            If besOO = False Then


                AplicaPrecioAEntidad(TiposEntidadesParaNavision.UnidadAdministrativa, 15, dPreciofijo, iIdDelegacionTramite, iIdDelegacionEconomica, dtFechaConcepto, iIdTratamientoFormato, _
                                     iIdEntidadDestino, dPorcentajeOtros, sEntidad)
            Else
                AplicaPrecioAEntidad(TiposEntidadesParaNavision.UnidadAdministrativa, 16, dPreciofijo, iIdDelegacionTramite, iIdDelegacionEconomica, dtFechaConcepto, iIdTratamientoFormato, _
                                    iIdEntidadDestino, dPorcentajeOtros, sEntidad)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dSetDatos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Applies every personal discount listed in the DESCUENTOS_PERSONALES table of the shared
    ''' DataSet, one AplicaDescuentoPersonal call per row whose concept type has rates. The rate,
    ''' the fee base and the description are worked out per row as described below.
    ''' </summary>
    Private Sub GeneraDescuentosPersonales(ByVal dHonorariosReferencia As Double, ByVal dHonorariosReales As Double, ByVal dtFechaEntradaDocumento As DateTime, _
                                           ByVal iIdDelegacionEconomica As Integer, ByVal iIdDelegacionTramite As Integer)
        Dim dSetDatos As DataSet
        Dim sEmisora As String
        Dim iAñoActual As Integer
        Dim iIndice As Integer
        Dim dPorcentaje As Double
        Dim dHonorarios As Double
        Dim aArray_Datos() As Object
        Dim sSociedades As String
        Dim aFilasColegiados() As DataRow
        Dim sNombreColegiado As String

        Try
            Dim dtFechaInicio As DateTime
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dtFechaInicio = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0)("fecha_inicial")
            Else 'no deberia haber nunca expediente en cargo sin estado tramite inicio, pero por si acaso:
                dtFechaInicio = Now

            End If
            ' The rates are looked up for the current year, while the concept itself is dated with
            ' the procedure's start date. GeneraDescuentosFijosAEntidad, by contrast, looks rates
            ' up by the start year.
            iAñoActual = Year(Now)

            Dim dtDescuentosPersonales As DataTable = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_DESCUENTOS_PERSONALES)
            ' dHonorarios is reset to the reference fees at the start of each row, so changes made
            ' for a FacturacionHonorarios row do not carry over to the rows after it.
            For iIndice = 0 To dtDescuentosPersonales.Rows.Count - 1
                'en una columna me guardo el Porcetaje_Descuento del descuento personal del final del tareas economicas
                dHonorarios = dHonorariosReferencia
                ' The lookup uses the row's concept identifier, the current year and the economic
                ' delegation. A row whose type has no rates is skipped and produces no concept.
                dSetDatos = dSetGetInfoDescuentoFromDb(dtDescuentosPersonales.Rows(iIndice)(IDENTIFICADOR_DESCUENTO_PERSONAL), iAñoActual, iIdDelegacionEconomica)
                If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then
                    ' For the UA discount, the rate comes from the concept type table. For SCP,
                    ' SLP and UTE colegiados, ReCalcularSociedadDescuento returns an array:
                    ' element 0 replaces the rate, and element 1 is text that is added to the
                    ' description.
                    If dtDescuentosPersonales.Rows(iIndice)(IDENTIFICADOR_DESCUENTO_PERSONAL) = iTiposConceptosEconomicos.DescuentoCentroUnidadadAdministrativa Then 'descuento UA
                        dPorcentaje = dSetDatos.Tables(0).Rows(0)("Porcentaje")
                        sSociedades = ""
                        If dtDescuentosPersonales.Rows(iIndice)(ID_TIPO_COLEGIADO) = TiposColegiados.SCP _
                            Or dtDescuentosPersonales.Rows(iIndice)(ID_TIPO_COLEGIADO) = TiposColegiados.SLP _
                            Or dtDescuentosPersonales.Rows(iIndice)(ID_TIPO_COLEGIADO) = TiposColegiados.UTE Then
                            aArray_Datos = ReCalcularSociedadDescuento(dtDescuentosPersonales.Rows(iIndice)(ID_COLEGIADO), dtFechaEntradaDocumento, dtDescuentosPersonales.Rows(iIndice)(IDENTIFICADOR_DESCUENTO_PERSONAL), dPorcentaje)
                            dPorcentaje = aArray_Datos(0)
                            sSociedades = aArray_Datos(1)

                            ' Non-empty text is wrapped before it is appended to the description,
                            ' so "X" becomes " (Col/s. X)". Empty text adds nothing.
                            If sSociedades <> "" Then
                                sSociedades = " (Col/s. " + sSociedades + ")"
                            End If
                        End If

                    Else
                        ' Every other type takes its rate from the row's own
                        ' PORCENTAJE_DESCUENTO_PERSONAL.
                        dPorcentaje = dtDescuentosPersonales.Rows(iIndice)(PORCENTAJE_DESCUENTO_PERSONAL)
                        ' For fee billing, an ID_GESTION_COBRO of 2 switches the base to the real
                        ' fees. A null or any other value sets both the fees and the rate to 0,
                        ' and the concept is still applied with those zero values.
                        If dtDescuentosPersonales.Rows(iIndice)(IDENTIFICADOR_DESCUENTO_PERSONAL) = iTiposConceptosEconomicos.FacturacionHonorarios Then
                            'si es cobro de honorarios miramos el tipo_gestion_cobro
                            If Not IsDBNull(dtDescuentosPersonales.Rows(iIndice)(ID_GESTION_COBRO)) AndAlso dtDescuentosPersonales.Rows(iIndice)(ID_GESTION_COBRO) = 2 Then
                                'es propia
                                dHonorarios = dHonorariosReales
                            Else
                                dHonorarios = 0
                                dPorcentaje = 0
                            End If
                        End If
                    End If
                    'miro a quien se le cobra el concepto
                    aFilasColegiados = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Select("Id_Entidad=" & dtDescuentosPersonales.Rows(iIndice)(ID_ENTIDAD))

                    'hay al menos uno
                    sNombreColegiado = aFilasColegiados(0).Item("Nombre")

                    ' The emitter passed on is always the literal "TORTAFEN", whatever the row
                    ' holds.
                    sEmisora = "TORTAFEN"


                    ' The row's Porcentaje (the entity's share) and dPorcentaje (the discount
                    ' rate) are passed separately. The sign, the IVA percentage and the
                    ' description come from the concept type row, with any partnership text
                    ' appended to the description.
                    AplicaDescuentoPersonal(dtDescuentosPersonales.Rows(iIndice)(IDENTIFICADOR_DESCUENTO_PERSONAL), dSetDatos.Tables(0).Rows(0)(ID_TIPO_CONCEPTO), 0, dtDescuentosPersonales.Rows(iIndice)(ID_ENTIDAD), sEmisora, sNombreColegiado, dtDescuentosPersonales.Rows(iIndice).Item("Porcentaje"), dPorcentaje, dHonorarios, dSetDatos.Tables(0).Rows(0)(SIGNO), dSetDatos.Tables(0).Rows(0)(PORCENTAJEIVA), dSetDatos.Tables(0).Rows(0)(DESCRIPCIONMOV) & sSociedades, iIdDelegacionTramite, dtFechaInicio)


                End If
            Next
            dtDescuentosPersonales = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dSetDatos = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' This method has no body, so calling it records nothing.
    ''' </summary>
    Private Sub GeneraOtrosConceptos()
        'ya lo procesamos en ProcessNegocios

    End Sub
    ''' <summary>
    ''' For each colegiado who collects their own fees, this works out that colegiado's share of the
    ''' real fees and splits it across every encargante. Each part gets its IRPF and IVA and is
    ''' recorded with AñadirConceptoCalculado as a type 5 concept.
    ''' </summary>
    Private Sub GeneraMinutas(ByVal dHonorariosReales As Double, ByVal iIdDelegacionEconomica As Integer, ByVal iIdDelegacionTramite As Integer, ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable)
        Dim oEntidad As New Entidad
        Dim iAñoActual As Integer
        Dim iContadorColegiados As Integer
        Dim iContadorEncargantes As Integer
        Dim iNumeroEncargantes As Integer
        Dim dSetDatos As DataSet
        Dim dImporteBaseMinutaColegiado As Double
        Dim dImporteBaseMinutaEncargante As Double
        Dim dImporteBaseMinutaEncarganteAcumulado As Double
        Dim dImporteIRPF As Double
        Dim dImporteIVA As Double
        Dim sNombreColegiado As String
        Dim sNombreEncargante As String


        Try
            iAñoActual = Year(Now)
            ' The type 5 rates are read for the current year and the economic delegation. If no
            ' type 5 row exists, no minuta is produced at all.
            dSetDatos = dSetGetInfoDescuentoFromDb(5, iAñoActual, iIdDelegacionEconomica)
            Dim dtDatosConceptoEconomico As DateTime
            If m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0 Then
                dtDatosConceptoEconomico = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0)("fecha_inicial")
            Else 'no deberia haber nunca expediente en cargo sin estado tramite inicio, pero por si acaso:
                dtDatosConceptoEconomico = Now

            End If
            If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then
                'para todos los colegiados del expediente
                For iContadorColegiados = 0 To dTableColegiados.Rows.Count - 1
                    ' Only a colegiado whose ID_GESTION_COBRO is 2 is processed. A null value is
                    ' caught by OrElse before any comparison is made.
                    If IsDBNull(dTableColegiados.Rows(iContadorColegiados)(ID_GESTION_COBRO)) OrElse dTableColegiados.Rows(iContadorColegiados)(ID_GESTION_COBRO) <> 2 Then
                        Continue For 'si no es GestionPropia no hay que cobrar los honorarios propios
                    End If
                    ' The colegiado's base is that colegiado's Porcentaje of the real fees,
                    ' rounded to cents. For example, 60 percent of 1000 gives 600.00.
                    dImporteBaseMinutaColegiado = Utilities.Round((dTableColegiados.Rows(iContadorColegiados).Item("Porcentaje") * dHonorariosReales) / 100, 2)
                    dImporteBaseMinutaEncarganteAcumulado = 0
                    'importe de la minuta que se emite a cada colegiado
                    iNumeroEncargantes = dTableEncargantes.Rows.Count
                    For iContadorEncargantes = 0 To iNumeroEncargantes - 1

                        ' Each encargante receives their Porcentaje of the colegiado's base,
                        ' rounded to cents. For example, 50 percent of 600.00 gives 300.00.
                        dImporteBaseMinutaEncargante = Utilities.Round((dTableEncargantes.Rows(iContadorEncargantes).Item("Porcentaje") * dImporteBaseMinutaColegiado) / 100, 2)

                        dImporteBaseMinutaEncarganteAcumulado = dImporteBaseMinutaEncarganteAcumulado + dImporteBaseMinutaEncargante
                        ' Worked example: a total of 100.00 split over three clients at 33.33%
                        ' gives 33.33 each, which adds up to 99.99. The last client gets the
                        ' missing 0.01 and ends at 33.34. If rounding overshoots, the excess is
                        ' taken off the last client in the same way.
                        If iContadorEncargantes = iNumeroEncargantes - 1 Then
                            'si es el ultimo encargante ajustamos el dImporteBaseMinutaEncargante para que el total de Honorarios Propios
                            'sea igual que la Honorarios Totales calculados en la minuta propuesta
                            If dImporteBaseMinutaEncarganteAcumulado <> dImporteBaseMinutaColegiado Then
                                ' Only the last encargante is adjusted, so the recorded bases add
                                ' up to dImporteBaseMinutaColegiado.
                                dImporteBaseMinutaEncargante = dImporteBaseMinutaEncargante + (dImporteBaseMinutaColegiado - dImporteBaseMinutaEncarganteAcumulado)
                            End If
                        End If
                        'Exhonerar al PNFP del IRPF
                        If Not (dTableColegiados.Rows(iContadorColegiados).Item("Irpf") IsNot DBNull.Value _
                                AndAlso dTableEncargantes.Rows(iContadorEncargantes).Item("Irpf") IsNot DBNull.Value _
                                AndAlso dTableColegiados.Rows(iContadorColegiados).Item("Irpf") > 0 _
                                AndAlso CBool(dTableEncargantes.Rows(iContadorEncargantes).Item("Irpf")) _
                                AndAlso oEntidad.GetTipoEntidad(dTableColegiados.Rows(iContadorColegiados)(ID_ENTIDAD)) = TiposEntidades.Colegio) Then

                            dImporteIRPF = 0
                        Else
                            ' The IRPF rate is read from the COLEGIADOS table of the shared
                            ' DataSet at the same row index as dTableColegiados, so both tables
                            ' are expected to list the colegiados in the same order. For example,
                            ' a base of 200 at a rate of 15 gives 30.00.
                            dImporteIRPF = Utilities.Round((dImporteBaseMinutaEncargante * m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iContadorColegiados).Item("Irpf")) / 100, 2) 'pasamos de %IRPF a IRPF
                        End If

                        ' IVA uses the type 5 percentage. For example, a base of 200 at 21 percent
                        ' gives 42.00.
                        dImporteIVA = Utilities.Round((dImporteBaseMinutaEncargante * dSetDatos.Tables(0).Rows(0)(PORCENTAJEIVA)) / 100, 2)

                        sNombreColegiado = dTableColegiados.Rows(iContadorColegiados).Item("Nombre")
                        sNombreEncargante = dTableEncargantes.Rows(iContadorEncargantes).Item("Nombre")


                        'Grabamos la minuta en el DataSet m_dSetConceptosEconomicosGeneracionInfo
                        AñadirConceptoCalculado(5, dSetDatos.Tables(0).Rows(0)(ID_TIPO_CONCEPTO), dTableColegiados.Rows(iContadorColegiados)(ID_ENTIDAD), dTableEncargantes.Rows(iContadorEncargantes)(ID_ENCARGANTE), sNombreColegiado, sNombreEncargante, dSetDatos.Tables(0).Rows(0)(DESCRIPCIONMOV), dImporteBaseMinutaEncargante, dImporteIRPF, dImporteIVA, "A", iIdDelegacionTramite, dtDatosConceptoEconomico)


                    Next
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dSetDatos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Módulo aplicación de minutas provisionales/ordinarias
    ''' </summary>
    ''' <returns>información del impuesto aplicado</returns>
    ''' <remarks></remarks>
    Private Function AplicaImpuestosMinutasProvisionales(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                         ByVal dTableInfoMinutas As DataTable, ByVal dTableColegiados As DataTable, _
                                                         ByVal dTableEncargantes As DataTable, ByVal iIdDelegacionEconomica As Integer, _
                                                         Optional ByVal iAplicacionOrigen As TiposAplicacionesOrigen = TiposAplicacionesOrigen.NINGUNO) As DataTable
        Dim iIndice As Integer
        Dim iAño As Integer
        Dim dSetDatos As DataSet
        Dim dIRPF As Double
        Dim dIVA As Double
        Dim aFilasColegiados() As DataRow
        Dim aFilasEncargantes() As DataRow
        Dim dPorcentajeIrpf As Double
        Dim dSetResultado As New DataSet
        Try
            'los FIJOS no llevan directamente el IRPF.
            'sólo hay que acomodar en el dataset para insertar en la BBDD.
            'primero añadimos las columnas dinámicas necesarias:


            If iAplicacionOrigen = TiposAplicacionesOrigen.DatosSala Then
                'hay que obtener la tabla de encargantes también por dentro:
                If dTableEncargantes Is Nothing Then
                    ' The query fills dSetResultado under the encargantes table name, and the
                    ' first table is then taken as dTableEncargantes.
                    Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectConceptosEconomicosInfoEncargantesNombre(iIdExpediente, iIdDocumento), dSetResultado, CONCEPTOS_ECONOMICOS_INFO_ENCARGANTES)
                    dTableEncargantes = dSetResultado.Tables(0)
                End If


                ' The presence of Irpf stands for all six columns. If Irpf is absent but one of
                ' the other five columns already exists, Columns.Add throws
                ' DuplicateNameException, which is logged and raised again as LogSavedException.
                If dTableInfoMinutas.Columns.Contains("Irpf") = False Then
                    'para DataSala había que meterle a mano los nuevos campos 
                    dTableInfoMinutas.Columns.Add("Irpf", Type.GetType("System.Double"))
                    dTableInfoMinutas.Columns.Add(IVA, Type.GetType("System.Double"))
                    dTableInfoMinutas.Columns.Add(ID_CONCEPTO, Type.GetType("System.Int32"))
                    dTableInfoMinutas.Columns.Add(ID_TIPO_CONCEPTO, Type.GetType("System.Int32"))
                    dTableInfoMinutas.Columns.Add(DESCRIPCION)
                    dTableInfoMinutas.Columns.Add(ESTATUS_CONCEPTO)
                End If
            End If
            'buscamos el IVA y Irpf TypeConcepto válido para el año actual
            iAño = Year(Now)
            dSetDatos = dSetGetInfoDescuentoFromDb(5, iAño, iIdDelegacionEconomica)
            ' If no type 5 rates exist for the current year, the table is returned without any
            ' changes.
            If dSetDatos.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0 Then

                'para todas las filas de dTableInfoMinutas:
                For iIndice = 0 To dTableInfoMinutas.Rows.Count - 1
                    ' Deleted rows are skipped, because their current values cannot be read. Rows
                    ' with a null IMPORTE are skipped too.
                    If dTableInfoMinutas.Rows(iIndice).RowState <> DataRowState.Deleted _
                        AndAlso IsDBNull(dTableInfoMinutas.Rows(iIndice).Item(IMPORTE)) = False Then
                        'si tiene importe:

                        'tenemos que recoger el Irpf del Colegiado/Ute Para calcular el Imporet de Irpf
                        aFilasColegiados = dTableColegiados.Select("ID_ENTIDAD=" & dTableInfoMinutas.Rows(iIndice)(ID_ENTIDAD_EMISORA))
                        aFilasEncargantes = dTableEncargantes.Select("ID_ENCARGANTE=" & dTableInfoMinutas.Rows(iIndice)(ID_ENTIDAD_DESTINO))
                        'calculamos el Imorte de Irpf
                        dPorcentajeIrpf = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectValorIrpfFromId(dTableInfoMinutas.Rows(iIndice).Item("id_irpf")))
                        dIRPF = Utilities.Round((dTableInfoMinutas.Rows(iIndice).Item(IMPORTE) * dPorcentajeIrpf) / 100, 2)
                        dTableInfoMinutas.Rows(iIndice).Item("Irpf") = dIRPF
                        'calculamos el Importe de Iva
                        dIVA = Utilities.Round((dTableInfoMinutas.Rows(iIndice).Item(IMPORTE) * dSetDatos.Tables(0).Rows(0)(PORCENTAJEIVA)) / 100, 2)
                        dTableInfoMinutas.Rows(iIndice).Item(IVA) = dIVA

                        dTableInfoMinutas.Rows(iIndice).Item(ID_TIPO_CONCEPTO) = dSetDatos.Tables(0).Rows(0)(ID_TIPO_CONCEPTO)
                        ' The description is the type's DESCRIPCIONMOV followed by
                        ' m_sCodigoDocumento.
                        dTableInfoMinutas.Rows(iIndice).Item(DESCRIPCION) = dSetDatos.Tables(0).Rows(0)(DESCRIPCIONMOV) & m_sCodigoDocumento


                    End If
                Next
            End If
            ' The rows were filled in place, so the same DataTable instance that came in is
            ' returned.
            Return dTableInfoMinutas
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dSetDatos = Nothing
        End Try
    End Function

#End Region


#Region "Métodos públicos"
#End Region

End Class
