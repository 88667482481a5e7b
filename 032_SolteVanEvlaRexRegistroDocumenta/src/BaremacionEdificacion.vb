' Calculates reference fees for the phases of a building document from a budget. The caller first
' sets dPresupuestoEntradaTabla, dPresupuestoAplicacion, dtFechaEntrada, iPeriodo and dTableFases,
' then calls Barema. Barema runs GetIdFromTablaBaremo to find the budget interval, then fills
' coefficient c and the fee of each phase row with data read through CacheBDCliente. The fee total
' builds up in m_dHonorariosReferencia. The other public functions are standalone helpers for the
' basic module and for the update coefficients. Every method logs unexpected errors remotely and
' rethrows them as LogSavedException.
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor

Public Class BaremacionEdificacion

#Region "Declaraciones"
    ''' <summary>
    ''' Set by GetIdFromTablaBaremo when the entry budget is at or below the Limite of the second
    ''' interval row. When set, Barema scales each c by Desde divided by the entry budget.
    ''' </summary>
    Private m_bEsCasoLimite As Boolean = False
    ''' <summary>
    ''' Budget used to pick the interval row; it is also the divisor in the boundary-case scaling.
    ''' </summary>
    Private m_dPresupuestoEntradaTabla As Double
    ''' <summary>
    ''' Budget that c multiplies, as a percentage, to give each phase's fee.
    ''' </summary>
    Private m_dPresupuestoAplicacion As Double
    ''' <summary>
    ''' Desde of the first returned interval row; written only when two or more rows come back.
    ''' </summary>
    Private m_dPresupuestoInferiorIntervalo As Double
    Private m_dPresupuestoCasoLimite As Double
    ''' <summary>
    ''' Running total of the phase fee shares; Barema adds to it and never clears it, only Reset
    ''' does.
    ''' </summary>
    Private m_dHonorariosReferencia As Double
    ''' <summary>
    ''' Input phase rows, read by column position through iColumnasFases; Barema writes c and the
    ''' fees straight into this table.
    ''' </summary>
    Private m_dTableFases As DataTable
    Private m_dTableResultadoBaremacionFases As DataTable
    ''' <summary>
    ''' Interval id passed to the coefficient query; set to -1 by Reset and when no interval row is
    ''' found.
    ''' </summary>
    Private m_idIntervaloTabla As Integer
    Private m_dtFechaEntrada As Date
    ''' <summary>
    ''' Period passed to the coefficient query; Barema forces it to 1 when the entry date is before
    ''' the decree date.
    ''' </summary>
    Private m_iPeriodo As Integer
    ''' <summary>
    ''' Update coefficient used when no CA row matches the date.
    ''' </summary>
    Private Const COEFICIENTE_ACTUALIZACION_DEFECTO As Double = 1.28
    Private Const TABLA_INTERVALOS_PRESUPUESTOS As String = "TIPOS_Baremacion_Intervalos_Presupuestos"
    Private Const TABLA_INTERVALOS_C As String = "TIPOS_Baremacion_Intervalos_Coeficientes"
    Private Const TABLA_INTERVALOS_COEFICIENTES_CA_VIGENTES As String = "TIPOS_Baremacion_Coeficientes_CA_Anuales"
    Private Const TABLA_MODULOS_MUNICIPIOS As String = "Tipos_baremacion_municipios_modulos"
    Private Const TABLA_MODULOS As String = "Tipos_Modulos"
    Private Const TABLA_COEFICIENTES_ACTUALIZACION_DIRECCION As String = "TIPOS_Baremacion_Coeficientes_Ca"
    ''' <summary>
    ''' appSettings key that holds the decree start date read by Barema.
    ''' </summary>
    Private KEY_FECHA_ENTRADA_DECRETO As String = "FechaEntradaDecreto"
#End Region

    ''' <summary>
    ''' Declared without As, so this and the next untyped properties return Object and callers get
    ''' boxed values.
    ''' </summary>
    Public ReadOnly Property bEscasolimite()
        Get
            Return m_bEsCasoLimite
        End Get
    End Property

    Public ReadOnly Property dPresupuestoInferiorIntervalo()
        Get
            Return m_dPresupuestoInferiorIntervalo
        End Get
    End Property

    Public ReadOnly Property dPresupuestoCasoLimite()
        Get
            Return m_dPresupuestoCasoLimite
        End Get
    End Property

    Public ReadOnly Property dHonorariosReferencia()
        Get
            Return m_dHonorariosReferencia
        End Get
    End Property

    Public ReadOnly Property dTableResultadoBaremacionFases()
        Get
            Return m_dTableResultadoBaremacionFases
        End Get
    End Property

    Public Property dPresupuestoAplicacion()
        Get
            Return m_dPresupuestoAplicacion
        End Get
        Set(ByVal value)
            m_dPresupuestoAplicacion = value
        End Set
    End Property

    Public Property dPresupuestoEntradaTabla()
        Get
            Return m_dPresupuestoEntradaTabla
        End Get
        Set(ByVal value)
            m_dPresupuestoEntradaTabla = value
        End Set
    End Property


    Public Property dTableFases() As DataTable
        Get
            Return m_dTableFases
        End Get
        Set(ByVal Value As DataTable)
            m_dTableFases = Value
        End Set
    End Property

    Public Property dtFechaEntrada() As Date
        Get
            Return m_dtFechaEntrada
        End Get
        Set(ByVal Value As Date)
            m_dtFechaEntrada = Value
        End Set
    End Property

    Public Property iPeriodo() As Integer
        Get
            Return m_iPeriodo
        End Get
        Set(ByVal Value As Integer)
            m_iPeriodo = Value
        End Set
    End Property


#Region "Métodos Públicos"

    ''' <summary>
    ''' Must run between calculations for different budgets. Barema keeps adding to
    ''' m_dHonorariosReferencia, and when a single interval row is found, GetIdFromTablaBaremo never
    ''' clears m_bEsCasoLimite or m_dPresupuestoCasoLimite.
    ''' </summary>
    Public Sub Reset()
        Try
            m_bEsCasoLimite = False
            m_dHonorariosReferencia = 0
            m_dPresupuestoAplicacion = 0
            m_dPresupuestoCasoLimite = 0
            m_dPresupuestoEntradaTabla = 0
            m_dPresupuestoInferiorIntervalo = 0
            m_idIntervaloTabla = -1
            m_dTableFases = Nothing
            m_dTableResultadoBaremacionFases = Nothing
            m_iPeriodo = 1
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    Public Sub Barema(ByVal id_documento As Integer)
        Try
            ' A factor of 1 selects the branch that keeps c at three decimals with no scaling.
            Barema(id_documento, 1)
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' For every row of dTableFases whose id_documento matches, fills column c and the fee columns.
    ''' It also adds each row's fee share to m_dHonorariosReferencia. Rows for other documents are
    ''' left unchanged.
    ''' </summary>
    Public Sub Barema(ByVal id_documento As Integer, ByVal dFactorNuevoBaremo As Double)
        Dim dFilasTablaInterna As DataTable
        Try
            Dim sFechaDecreto As String = ConfigurationSettings.AppSettings(KEY_FECHA_ENTRADA_DECRETO)
            ' A missing key gives Nothing, which VB's = treats as equal to "", so a missing key
            ' and an empty value both fall back to the fixed date. CDate then parses that string
            ' with the current culture.
            If (sFechaDecreto = "") Then sFechaDecreto = "01/10/2010"
            If (m_dtFechaEntrada < CDate(sFechaDecreto)) Then
                m_iPeriodo = 1
            End If
            ' The new table is replaced at once by a reference to m_dTableFases, so every write
            ' below changes the caller's table itself.
            dFilasTablaInterna = New DataTable
            dFilasTablaInterna = m_dTableFases
            ' Must run before the loop, because the interval id and the boundary-case fields it
            ' sets are read for each row.
            GetIdFromTablaBaremo()
            For iFila As Integer = 0 To dFilasTablaInterna.Rows.Count - 1
                If (id_documento = dFilasTablaInterna.Rows(iFila).Item(iColumnasFases.id_documento)) Then
                    With dFilasTablaInterna
                        ' A DBNull instalacion is passed as 0; IsNull returns it as a String,
                        ' which is converted implicitly to Integer.
                        .Rows(iFila).Item(iColumnasFases.c) = _
                            dGetCoeficienteCFase( _
                                                        m_idIntervaloTabla, _
                                                        .Rows(iFila).Item(iColumnasFases.id_fase), _
                                                        IsNull(dFilasTablaInterna.Rows(iFila).Item(iColumnasFases.instalacion), 0), _
                                                        m_iPeriodo)
                        ' Example with factor 1 in the boundary case: c 5.1234 is rounded to
                        ' 5.123. With Desde 100000 and an entry budget of 95000 it becomes 5.393.
                        ' With an application budget of 95000 the fee is 5123.35.
                        If dFactorNuevoBaremo = 1 Then
                            .Rows(iFila).Item(iColumnasFases.c) = Math.Round(.Rows(iFila).Item(iColumnasFases.c), 3)
                            If (m_bEsCasoLimite) Then
                                .Rows(iFila).Item(iColumnasFases.c) = Math.Round(m_dPresupuestoInferiorIntervalo / m_dPresupuestoEntradaTabla * .Rows(iFila).Item(iColumnasFases.c), 3)
                            End If

                            .Rows(iFila).Item(iColumnasFases.honorarios_referencia) = _
                                Math.Round(m_dPresupuestoAplicacion * .Rows(iFila).Item(iColumnasFases.c) / 100, 2)

                        Else

                            .Rows(iFila).Item(iColumnasFases.c) = Math.Round(.Rows(iFila).Item(iColumnasFases.c), 3)
                            ' With a factor other than 1, the scaled c is rounded to two decimals,
                            ' not three. For example, 5.123 × 1.1 = 5.6353 gives 5.64, and the
                            ' boundary-case scaling then rounds it to three decimals.
                            .Rows(iFila).Item(iColumnasFases.c) = Math.Round((.Rows(iFila).Item(iColumnasFases.c) * dFactorNuevoBaremo), 2)
                            If (m_bEsCasoLimite) Then
                                .Rows(iFila).Item(iColumnasFases.c) = Math.Round(m_dPresupuestoInferiorIntervalo / m_dPresupuestoEntradaTabla * .Rows(iFila).Item(iColumnasFases.c), 3)

                            End If

                            .Rows(iFila).Item(iColumnasFases.honorarios_referencia) = _
                            Math.Round(m_dPresupuestoAplicacion * .Rows(iFila).Item(iColumnasFases.c) / 100, 2)
                        End If
                        ' Only the phase's porcentaje share of the fee counts toward the total.
                        ' For example, 40 % of 5123.35 gives 2049.34.
                        m_dHonorariosReferencia += Math.Round(.Rows(iFila).Item(iColumnasFases.porcentaje) * .Rows(iFila).Item(iColumnasFases.honorarios_referencia) / 100, 2)
                        ' Replaces the full fee in the cell with that same share, so after the
                        ' loop the column holds shares whose sum for this call equals the amount
                        ' added to the total.
                        .Rows(iFila).Item(iColumnasFases.honorarios_referencia) = Math.Round(.Rows(iFila).Item(iColumnasFases.porcentaje) * .Rows(iFila).Item(iColumnasFases.honorarios_referencia) / 100, 2)

                    End With
                End If
            Next
            ' The result property points to the same table object as dTableFases, not to a copy.
            m_dTableResultadoBaremacionFases = dFilasTablaInterna
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dFilasTablaInterna IsNot Nothing Then dFilasTablaInterna.Dispose()
        End Try


    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Picks the budget interval for m_dPresupuestoEntradaTabla. With exactly one row, that row's
    ''' id is used. With none, the id is -1. With two or more, the second row's Limite decides. For
    ''' example, with Limite 100000, an entry of 95000 takes the second row and marks a boundary
    ''' case, while 120000 takes the first row.
    ''' </summary>
    Private Sub GetIdFromTablaBaremo()
        Dim dsTablas As DataSet
        Try

            dsTablas = dSetGetFilasTablasBaremoFromDb(m_dPresupuestoEntradaTabla)
            If (dsTablas.Tables(TABLA_INTERVALOS_PRESUPUESTOS).Rows.Count = 1) Then
                m_idIntervaloTabla = dsTablas.Tables(TABLA_INTERVALOS_PRESUPUESTOS).Rows(0)("Id_Intervalo")
            Else
                If (dsTablas.Tables(TABLA_INTERVALOS_PRESUPUESTOS).Rows.Count > 0) Then
                    ' Reaching here means Count is 2 or more, so Rows(1) exists.
                    m_dPresupuestoCasoLimite = dsTablas.Tables(TABLA_INTERVALOS_PRESUPUESTOS).Rows(1)("Limite")
                    If (m_dPresupuestoEntradaTabla <= m_dPresupuestoCasoLimite) Then
                        m_idIntervaloTabla = dsTablas.Tables(TABLA_INTERVALOS_PRESUPUESTOS).Rows(1)("Id_Intervalo")
                        m_bEsCasoLimite = True
                    Else
                        m_idIntervaloTabla = dsTablas.Tables(TABLA_INTERVALOS_PRESUPUESTOS).Rows(0)("Id_Intervalo")
                        m_bEsCasoLimite = False
                    End If
                    ' Desde always comes from the first row, whichever interval was chosen.
                    m_dPresupuestoInferiorIntervalo = dsTablas.Tables(TABLA_INTERVALOS_PRESUPUESTOS).Rows(0)("Desde")
                Else
                    m_idIntervaloTabla = -1
                End If
            End If
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dsTablas IsNot Nothing Then dsTablas.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Returns the modulo column of the row from dGetModuloAplicacion; when no row matches, that
    ''' row is a placeholder, so the result is 0.
    ''' </summary>
    Public Function dCalcula_ModuloBasico(ByVal iIdAyuntamiento As Integer, ByVal dtFechaEntrada As Date) As Double
        Try
            Dim dr As DataRow
            dr = dGetModuloAplicacion(dtFechaEntrada, iIdAyuntamiento)
            Return dr.Item("modulo")
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    'Calculo de la C en funcion de la fecha de entrada 

    Public Function dCalcula_CoefActualizacionVigente(ByVal dtFechaEntrada As Date) As Double
        Try
            Dim iCoeficienteActualizacion As Double

            ' Gives the CA of the first matching row for the date, or 1.28 when there is none.
            iCoeficienteActualizacion = _
                    dGetCoeficienteActualizacionVigente(dtFechaEntrada)
            Return iCoeficienteActualizacion

        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Function dCalcula_CoefActualizacionDireccion(ByVal dtFechaEntrada As Date) As Double
        Try
            Dim iCoeficienteActualizacion As Double

            ' Same lookup against the direction coefficient table, with the same 1.28 fallback.
            iCoeficienteActualizacion = _
                    dGetCoeficienteActualizacionDireccion(dtFechaEntrada)
            Return iCoeficienteActualizacion

        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Brings a budget from an older date to the current one. The old date selects the direction
    ''' coefficient and the current date the vigente coefficient, and both go to the overload below.
    ''' </summary>
    Public Function dCalcula_PresupuestoActualizadoDireccion( _
                        ByVal dPresupuesto_a_Actualizar As Double, _
                        ByVal dtFechaCalculoPresupuestoAnterior As Date, _
                        ByVal dtFechaCalculoPresupuestoActual As Date) As Double

        Try
            Dim dCoefActualPresupuestoAntiguo As Double = dCalcula_CoefActualizacionDireccion(dtFechaCalculoPresupuestoAnterior)
            Dim dCoeficienteActualizacion As Double = dCalcula_CoefActualizacionVigente(dtFechaCalculoPresupuestoActual)
            Dim iFinal As Double = dCalcula_PresupuestoActualizadoDireccion( _
                                    dPresupuesto_a_Actualizar, _
                                    dCoefActualPresupuestoAntiguo, _
                                    dCoeficienteActualizacion)
            Return iFinal

        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Budget × vigente ÷ old coefficient. For example, 100000 × 1.28 ÷ 1.20 = 106666.67. Because
    ''' this is Double division, a zero old coefficient gives Infinity, or NaN for a zero budget,
    ''' rather than an error.
    ''' </summary>
    Public Function dCalcula_PresupuestoActualizadoDireccion( _
                        ByVal dPresupuesto_a_Actualizar As Double, _
                        ByVal dCoeficiente_c_Actualizacion As Double, _
                        ByVal dCoeficiente_c_Vigente As Double) As Double
        Try
            Return (dPresupuesto_a_Actualizar * dCoeficiente_c_Vigente / dCoeficiente_c_Actualizacion)
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Mc times the basic module. For example, 1.2 × 500 = 600.
    ''' </summary>
    Public Function dCalcula_PMB(ByVal d_Mc As Double, ByVal dModuloBasico As Double) As Double
        Try
            Return (d_Mc * dModuloBasico)
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Fills a new DataSet table named TABLA_INTERVALOS_PRESUPUESTOS with the interval rows the
    ''' query returns for the budget; the caller disposes it.
    ''' </summary>
    Private Function dSetGetFilasTablasBaremoFromDb(ByVal dPresupuestoEntradaTabla As Double) As DataSet
        Dim dsTablas As DataSet
        Dim c As CacheBDCliente
        Try
            dsTablas = New DataSet()

            c = New CacheBDCliente()
            c.DameTablaSelect(dsTablas, TABLA_INTERVALOS_PRESUPUESTOS, ConsultasBaremacion.sSqlSelectIntervaloAfectado(dPresupuestoEntradaTabla))

            Return dsTablas

        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            c = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Valor_Coeficiente from the first matching row, or 0 when no row matches. Along with
    ''' the phase's instalacion, the query receives FASEINDIFERENTEINSTALACION.
    ''' </summary>
    Private Function dGetCoeficienteCFase(ByVal IdIntervalo As Integer, ByVal idfase As Integer, ByVal iIdInstalacion As Integer, ByVal iPeriodo As Integer) As Double
        Dim dsTablas As DataSet
        Dim d As Double = 0
        Dim c As CacheBDCliente
        Dim sSql As String

        Try
            sSql = ConsultasBaremacion.sSqlSelectCoeficientesCFases(IdIntervalo, idfase, iIdInstalacion, EnumBaremacion.FASEINDIFERENTEINSTALACION, iPeriodo)

            c = New CacheBDCliente
            dsTablas = New DataSet
            c.DameTablaSelect(dsTablas, TABLA_INTERVALOS_C, sSql)
            If (dsTablas.Tables(TABLA_INTERVALOS_C).Rows.Count > 0) Then
                d = CDbl(dsTablas.Tables(TABLA_INTERVALOS_C).Rows(0)("Valor_Coeficiente"))
            End If
            Return d
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            c = Nothing
            If dsTablas IsNot Nothing Then dsTablas.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads CA from the first row of the annual coefficient table for the date, or uses
    ''' COEFICIENTE_ACTUALIZACION_DEFECTO when no row exists.
    ''' </summary>
    Private Function dGetCoeficienteActualizacionVigente(ByVal dtFechaEntrada As Date) As Double
        Dim dsTablas As DataSet
        Dim d As Double = 0
        Dim c As CacheBDCliente
        Try

            dsTablas = New DataSet
            c = New CacheBDCliente
            c.DameTablaSelect( _
                    dsTablas, _
                    TABLA_INTERVALOS_COEFICIENTES_CA_VIGENTES, _
                    ConsultasBaremacion.sSqlSelectCoeficienteActualizacionVigente(dtFechaEntrada))

            If (dsTablas.Tables(TABLA_INTERVALOS_COEFICIENTES_CA_VIGENTES).Rows.Count > 0) Then
                d = dsTablas.Tables(TABLA_INTERVALOS_COEFICIENTES_CA_VIGENTES).Rows(0)("CA")
            Else
                d = COEFICIENTE_ACTUALIZACION_DEFECTO
            End If
            Return d

        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            c = Nothing
            If dsTablas IsNot Nothing Then dsTablas.Dispose()
        End Try
    End Function


    'Obtengo el valor del coeficiente que pasando la fecha de entrada de la direccion saco el coeficiente de la orden de la Dirección General

    Private Function dGetCoeficienteActualizacionDireccion(ByVal dtFechaEntrada As Date) As Double
        Dim dsTablas As DataSet
        Dim d As Double = 0
        Dim c As CacheBDCliente

        Try
            dsTablas = New DataSet
            c = New CacheBDCliente

            c.DameTablaSelect(dsTablas, _
                    TABLA_COEFICIENTES_ACTUALIZACION_DIRECCION, _
                    ConsultasBaremacion.sSqlSelectCoeficienteActualizacionDireccion(dtFechaEntrada))

            ' Only the first row is used when the query returns several.
            If (dsTablas.Tables(TABLA_COEFICIENTES_ACTUALIZACION_DIRECCION).Rows.Count > 0) Then
                d = dsTablas.Tables(TABLA_COEFICIENTES_ACTUALIZACION_DIRECCION).Rows(0)("CA")
            Else
                d = COEFICIENTE_ACTUALIZACION_DEFECTO
            End If
            Return d
        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            c = Nothing
            If dsTablas IsNot Nothing Then dsTablas.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' The date reaches the query as a culture-formatted string produced by CStr. When no row
    ''' matches, the row returned is a new one with Id_Modulo -1 and Modulo 0.
    ''' </summary>
    Public Function dGetModuloAplicacion(ByVal dtFechaEntrada As Date, ByVal iIdMunicipio As Integer) As DataRow
        Dim dsTablas As DataSet
        Dim drRow As DataRow
        Dim c As CacheBDCliente

        Try


            dsTablas = New DataSet
            c = New CacheBDCliente
            c.DameTablaSelect(dsTablas, _
                    TABLA_MODULOS_MUNICIPIOS, _
                    ConsultasBaremacion.sSqlSelectModuloAplicacion(CStr(dtFechaEntrada), iIdMunicipio))

            If (dsTablas.Tables(TABLA_MODULOS_MUNICIPIOS).Rows.Count > 0) Then
                drRow = dsTablas.Tables(TABLA_MODULOS_MUNICIPIOS).Rows(0)
            Else
                ' NewRow only creates a row with the table's schema; the row is not added to the
                ' table.
                drRow = dsTablas.Tables(TABLA_MODULOS_MUNICIPIOS).NewRow()
                drRow("Id_Modulo") = -1
                drRow("Modulo") = 0
            End If

            Return drRow

        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            c = Nothing
            If dsTablas IsNot Nothing Then dsTablas.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Returns the value unchanged unless it is DBNull. A Nothing argument is not DBNull, so it
    ''' comes back as Nothing rather than as the default.
    ''' </summary>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As String
        Try

            If Not IsDBNull(objeto) Then
                Return objeto
            Else
                Return ValorSiEsNulo
            End If

        Catch Excep As Generic.Log.LogSavedException
            Throw Excep
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

#Region "Estructuras"

    ''' <summary>
    ''' Column positions in dTableFases; Barema reads and writes cells by these numbers, so the
    ''' table's columns must be in exactly this order.
    ''' </summary>
    Private Enum iColumnasFases
        'Columnas de la anterior tabla temporal
        id_expediente = 0
        id_documento = 1
        id_fase = 2
        id_grupo = 3
        instalacion = 4
        porcentaje = 5
        c = 6
        honorarios_referencia = 7
    End Enum

    Private Enum EnumBaremacion
        ''' <summary>
        ''' Passed to the coefficient query together with the phase's instalacion value.
        ''' </summary>
        FASEINDIFERENTEINSTALACION = 2
    End Enum

#End Region

End Class
